' Stand-in: the in-process clipboard that the Office stand-ins' Copy fills and the Visio
' stand-in's Paste and Characters.Paste read. Positions and sizes are in points.
Public Class ClipShape
    Public Name As String
    Public Text As String = ""
    Public Left As Double
    Public Top As Double
    Public Width As Double
    Public Height As Double
    Public Rotation As Double
    Public FlipH As Boolean
    Public FlipV As Boolean
End Class

Public Module StandInClipboard
    ''' <summary>Shapes copied last; Nothing when text was copied.</summary>
    Public Shapes As List(Of ClipShape)
    ''' <summary>Text copied last; Nothing when shapes were copied.</summary>
    Public Text As String

    Public Sub SetShapes(copied As IEnumerable(Of ClipShape))
        Shapes = New List(Of ClipShape)(copied)
        Text = Nothing
    End Sub

    Public Sub SetText(copied As String)
        Text = copied
        Shapes = Nothing
    End Sub
End Module
