Public Class AdjustmentsData
    Private mCount As Integer
    ''' <summary>
    ''' Declares nine elements, indices 0 to 8; Count is stored on its own, so it need not match the
    ''' array length.
    ''' </summary>
    Private mItem(8) As Single
    Public Property Item As Single()
        Get
            Return mItem
        End Get
        Set(ByVal value As Single())
            ' Replaces the array reference itself; the caller's array is not copied.
            mItem = value
        End Set
    End Property
    Public Property Count As Integer
        Get
            Return mCount
        End Get
        Set(ByVal value As Integer)
            mCount = value
        End Set
    End Property
End Class
