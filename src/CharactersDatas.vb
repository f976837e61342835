''' <summary>
''' Typed list of CharactersData runs on CollectionBase: Add and Insert reject Nothing with
''' ArgumentNullException, Remove throws ArgumentException for a run not in the list, and
''' Contains and IndexOf compare by reference.
''' </summary>
Public Class CharactersDatas
    Inherits CollectionBase

#Region "コレクション メソッド"

    ''' <summary>
    ''' An index outside 0 to Count - 1 throws ArgumentOutOfRangeException.
    ''' </summary>
    Public Default Property Item(index As Integer) As CharactersData
        Get
            Return CType(MyBase.List(index), CharactersData)
        End Get

        Set(ByVal value As CharactersData)
            MyBase.List(index) = value
        End Set
    End Property

    Public Function Add(value As CharactersData) As Integer
        Return MyBase.List.Add(value)
    End Function

    Public Function IndexOf(value As CharactersData) As Integer
        Return MyBase.List.IndexOf(value)
    End Function

    Public Sub Insert(index As Integer, value As CharactersData)
        MyBase.List.Insert(index, value)
    End Sub

    Public Sub Remove(value As CharactersData)
        MyBase.List.Remove(value)
    End Sub

    Public Function Contains(value As CharactersData) As Boolean
        Return MyBase.List.Contains(value)
    End Function

#End Region
End Class
