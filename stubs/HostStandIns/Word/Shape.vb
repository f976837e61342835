' Stand-in: the Word-only members of the shared Office shape model: the page a floating shape is
' anchored on, and a drawing canvas's members.
Imports System.Runtime.InteropServices

Namespace OfficeModel

    Partial Public Class Shape
        ''' <summary>1-based page of the paragraph the shape is anchored to (Word); new shapes go to page 1.</summary>
        Friend PageNumber As Integer = 1

        ''' <summary>The members of a drawing canvas (Type 20); throws for any other shape, as Word does.</summary>
        Public ReadOnly Property CanvasItems As Shapes
            Get
                If Type <> 20 Then Throw New COMException("This member can only be accessed for a drawing canvas.")
                Return Items
            End Get
        End Property
    End Class

End Namespace
