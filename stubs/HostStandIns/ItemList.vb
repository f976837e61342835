' Stand-in helper: the list behind the host stand-ins' collections (1-based Item is declared by each collection).
Public MustInherit Class ItemList(Of T)
    Implements IEnumerable

    Friend ReadOnly mItems As New List(Of T)

    Public ReadOnly Property Count As Integer
        Get
            Return mItems.Count
        End Get
    End Property

    ''' <summary>Enumerates a snapshot, so members may be removed while looping.</summary>
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return mItems.ToArray().GetEnumerator()
    End Function

    Friend Sub AddItem(item As T)
        mItems.Add(item)
    End Sub

    Friend Sub RemoveItem(item As T)
        mItems.Remove(item)
    End Sub

    Friend Function ToList() As List(Of T)
        Return New List(Of T)(mItems)
    End Function
End Class
