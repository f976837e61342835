''' <summary>
''' A callout's adjustment handle, as fractions of the shape's Width and Height.
''' </summary>
Public Class CalloutControlHandle
    Public Property X As Double
    Public Property Y As Double
End Class

Public Class CalloutControlHandles
    Inherits CollectionBase

    Public Default Property Item(ByVal index As Integer) As CalloutControlHandle
        Get
            Return CType(MyBase.List(index), CalloutControlHandle)
        End Get
        Set(ByVal value As CalloutControlHandle)
            MyBase.List(index) = value
        End Set
    End Property

    Public Function Add(ByVal value As CalloutControlHandle) As Integer
        Return MyBase.List.Add(value)
    End Function
End Class
