' Stand-in: the PowerPoint-only members of the shared Office shape: HasTextFrame and PlaceholderFormat.
Imports System.Runtime.InteropServices

Namespace OfficeModel

    Partial Public Class Shape
        ''' <summary>Set for a slide placeholder; Type is then 14.</summary>
        Friend Placeholder As PlaceholderFormat

        ''' <summary>-1 for shapes that hold text (auto shapes, callouts, freeforms, text boxes), 0 for connectors,
        ''' lines, pictures, groups and frames; a placeholder answers for what it holds.</summary>
        Public ReadOnly Property HasTextFrame As Integer
            Get
                Dim kind = If(Placeholder Is Nothing, Type, Placeholder.ContainedType)
                Return If(Connector = 0 AndAlso {1, 2, 5, 17}.Contains(kind), -1, 0)
            End Get
        End Property

        Public ReadOnly Property PlaceholderFormat As PlaceholderFormat
            Get
                If Placeholder Is Nothing Then Throw New COMException("This shape is not a placeholder.")
                Return Placeholder
            End Get
        End Property
    End Class

    Public Class PlaceholderFormat
        ''' <summary>PpPlaceholderType: 1 title, 2 body, 3 center title, 4 subtitle, 7 object, 18 picture, …</summary>
        Public ReadOnly Property Type As Integer
        ''' <summary>MsoShapeType of the content: 1 for text, 13 picture, 3 chart, 19 table, 24 SmartArt.</summary>
        Public ReadOnly Property ContainedType As Integer

        Friend Sub New(type As Integer, containedType As Integer)
            Me.Type = type
            Me.ContainedType = containedType
        End Sub
    End Class

End Namespace
