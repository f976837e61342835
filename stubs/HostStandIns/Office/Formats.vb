' Stand-in: the Office line, fill, colour, connector and adjustment formats of a shape, shared by the
' stand-in Excel, Word and PowerPoint. Enumerations are the Mso numbers as plain Integers.
Namespace OfficeModel

    Public Class ColorFormat
        ''' <summary>R + 256·G + 65536·B.</summary>
        Public Property RGB As Integer
    End Class

    Public Class LineFormat
        Public ReadOnly Property ForeColor As New ColorFormat
        Public Property BeginArrowheadLength As Integer = 2
        Public Property BeginArrowheadStyle As Integer = 1
        Public Property BeginArrowheadWidth As Integer = 2
        Public Property EndArrowheadLength As Integer = 2
        Public Property EndArrowheadStyle As Integer = 1
        Public Property EndArrowheadWidth As Integer = 2
        Public Property DashStyle As Integer = 1
        Public Property Pattern As Integer = -2
        Public Property Style As Integer = 1
        Public Property Transparency As Single
        Public Property Visible As Integer = -1
        Public Property Weight As Single = 0.75
    End Class

    Public Class FillFormat
        Public ReadOnly Property ForeColor As New ColorFormat
        Public Property Transparency As Single
        Public Property Type As Integer = 1
        Public Property Visible As Integer = -1
    End Class

    Public Class ConnectorFormat
        Public Property BeginConnectedShape As Shape
        Public Property EndConnectedShape As Shape
        ''' <summary>1 straight, 2 elbow, 3 curve.</summary>
        Public Property Type As Integer = 1
        ''' <summary>Drawing ids of the glued shapes, resolved to shapes once the whole drawing is read.</summary>
        Friend BeginID, EndID As Integer

        Public ReadOnly Property BeginConnected As Integer
            Get
                Return If(BeginConnectedShape Is Nothing, 0, -1)
            End Get
        End Property

        Public ReadOnly Property EndConnected As Integer
            Get
                Return If(EndConnectedShape Is Nothing, 0, -1)
            End Get
        End Property
    End Class

    Public Class Adjustments
        Friend ReadOnly Values As New List(Of Single)

        ''' <summary>1-based; throws past the shape's last adjustment, as Office does.</summary>
        Default Public Property Item(Index As Integer) As Single
            Get
                Return Values(Index - 1)
            End Get
            Set(value As Single)
                Values(Index - 1) = value
            End Set
        End Property
    End Class

End Namespace
