' Stand-in: the PowerPoint application that the add-in drives late-bound through CreateObject("PowerPoint.Application"):
' Application, Presentations, Presentation with its window, selection and page setup. Presentations open real .pptx files.
Imports System.Runtime.InteropServices
Imports HostStandIns.OfficeModel

Namespace PowerPoint

    <ProgId("PowerPoint.Application")>
    Public Class Application
        Public ReadOnly Property Presentations As New Presentations
        Public ReadOnly Property Version As String = "14.0"
        Public Property Visible As Integer
        ''' <summary>PpWindowState: 1 normal, 2 minimized, 3 maximized.</summary>
        Public Property WindowState As Integer = 1

        Public Sub Quit()
            Presentations.List.Clear()
        End Sub
    End Class

    Public Class Presentations
        Friend ReadOnly List As New List(Of Presentation)

        ''' <summary>A new presentation with no slides.</summary>
        Public Function Add() As Presentation
            Dim p As New Presentation(Me)
            List.Add(p)
            Return p
        End Function

        ''' <summary>Reads a .pptx file; anything else (a .ppt, a damaged file) throws.</summary>
        Public Function Open(FileName As String, Optional [ReadOnly] As Integer = 0) As Presentation
            Dim p As New Presentation(Me)
            p.Load(FileName)
            List.Add(p)
            Return p
        End Function
    End Class

    Partial Public Class Presentation
        Private ReadOnly mOwner As Presentations
        Public ReadOnly Property Slides As New Slides(Me)
        Public ReadOnly Property Windows As New DocumentWindows
        Public ReadOnly Property PageSetup As New PageSetup

        Friend Sub New(owner As Presentations)
            mOwner = owner
        End Sub

        ''' <summary>Closes without saving; the presentation leaves Presentations.</summary>
        Public Sub Close()
            mOwner.List.Remove(Me)
        End Sub
    End Class

    Public Class DocumentWindows
        Private ReadOnly mList As New List(Of DocumentWindow) From {New DocumentWindow}

        Default Public ReadOnly Property Item(Index As Integer) As DocumentWindow
            Get
                Return mList(Index - 1)
            End Get
        End Property
    End Class

    Public Class DocumentWindow
        Public ReadOnly Property Selection As New Selection
    End Class

    ''' <summary>The window's selection: the shapes selected last on its slides.</summary>
    Public Class Selection : Inherits ShapeSelection
    End Class

    ''' <summary>Slide size in points; SlideSize is the PpSlideSizeType, SlideOrientation the MsoOrientation.</summary>
    Public Class PageSetup
        Public Property SlideWidth As Single = 720
        Public Property SlideHeight As Single = 540
        Public Property SlideSize As Integer = 1

        Public ReadOnly Property SlideOrientation As Integer
            Get
                Return If(SlideWidth >= SlideHeight, 1, 2)
            End Get
        End Property
    End Class

End Namespace
