' Stand-in for Visio's Application, InvisibleApp, Windows, Window and Selection, with the application events.
Imports System.Runtime.InteropServices

Namespace Global.Microsoft.Office.Interop.Visio

    Public Class Application
        Public Event MarkerEvent(app As Application, SequenceNum As Integer, ContextString As String)
        Public Event VisioIsIdle(app As Application)
        Public Event AfterModal(app As Application)
        Public Event AppObjActivated(app As Application)
        Public Event WindowActivated(Window As Window)
        Public Event WindowChanged(Window As Window)
        Public Event SelectionChanged(Window As Window)
        Public Event WindowOpened(Window As Window)
        Public Event BeforeWindowClosed(Window As Window)

        Private ReadOnly mDocuments As Documents
        Private ReadOnly mWindows As New Windows
        Private ReadOnly mWindow As Window
        Private mActiveWindow As Window
        Private mLastMarker As Integer

        Public Sub New()
            mDocuments = New Documents(Me)
            mWindow = New Window(Me, Nothing, VisWinTypes.visApplication)
        End Sub

        Public Property Visible As Boolean = True
        ''' <summary>The main window's handle; the host window sets it.</summary>
        Public Property WindowHandle32 As Integer
        ''' <summary>0 stops the events (the marker queue included); non-zero lets them run.</summary>
        Public Property EventsEnabled As Short = -1
        Public Property InhibitSelectChange As Boolean
        Public Property OnDataChangeDelay As Integer
        Public Property ShowChanges As Boolean = True

        ''' <summary>
        ''' Fixed at "14.0" in this stub, while Visio reports the version of the application that is
        ''' actually running.
        ''' </summary>
        Public ReadOnly Property Version As String
            Get
                Return "14.0"
            End Get
        End Property

        ''' <summary>
        ''' Always False in this stub, since it never runs an undo or redo; in Visio it is True
        ''' while an undo or redo is in progress.
        ''' </summary>
        Public ReadOnly Property IsUndoingOrRedoing As Boolean
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property Documents As Documents
            Get
                Return mDocuments
            End Get
        End Property

        Public ReadOnly Property Windows As Windows
            Get
                Return mWindows
            End Get
        End Property

        ''' <summary>The application's own frame window; never Nothing.</summary>
        Public ReadOnly Property Window As Window
            Get
                Return mWindow
            End Get
        End Property

        Public ReadOnly Property ActiveWindow As Window
            Get
                Return mActiveWindow
            End Get
        End Property

        Public ReadOnly Property ActiveDocument As Document
            Get
                Return If(mActiveWindow Is Nothing, Nothing, mActiveWindow.Document)
            End Get
        End Property

        Public ReadOnly Property ActivePage As Page
            Get
                Return If(mActiveWindow Is Nothing, Nothing, mActiveWindow.Page)
            End Get
        End Property

        ''' <summary>The stand-in keeps no undo history, so there is nothing to purge.</summary>
        Public Sub PurgeUndo()
        End Sub

        ''' <summary>Raises MarkerEvent later, from the WinForms message loop, once the running call has returned.</summary>
        Public Function QueueMarkerEvent(ContextString As String) As Integer
            mLastMarker += 1
            Dim seq = mLastMarker
            Dim t = New System.Windows.Forms.Timer With {.Interval = 1}
            AddHandler t.Tick, Sub()
                                   If EventsEnabled = 0 Then Return
                                   t.Dispose()
                                   RaiseEvent MarkerEvent(Me, seq, ContextString)
                               End Sub
            t.Start()
            Return seq
        End Function

        ''' <summary>Closes every document.</summary>
        Public Sub Quit()
            ' Unlike Visio's Quit, this ends no application: it only closes the documents, and the
            ' object stays usable afterwards.
            For Each d As Document In mDocuments
                d.Close()
            Next
        End Sub

        ' ---- stand-in only: the host window raises these

        Public Sub RaiseVisioIsIdle()
            If EventsEnabled <> 0 Then RaiseEvent VisioIsIdle(Me)
        End Sub

        Public Sub RaiseAppObjActivated()
            If EventsEnabled <> 0 Then RaiseEvent AppObjActivated(Me)
        End Sub

        Public Sub RaiseWindowChanged(Window As Window)
            If EventsEnabled <> 0 Then RaiseEvent WindowChanged(Window)
        End Sub

        ' ---- what the windows report

        Friend Sub OpenWindow(doc As Document)
            Dim w = New Window(Me, doc, VisWinTypes.visDrawing)
            w.Page = doc.Pages(1)
            mWindows.AddItem(w)
            If EventsEnabled <> 0 Then RaiseEvent WindowOpened(w)
            w.Activate()
        End Sub

        Friend Sub OnActivated(w As Window)
            If w.Type <> VisWinTypes.visDrawing Then
                RaiseAppObjActivated()
                Return
            End If
            mActiveWindow = w
            If EventsEnabled <> 0 Then RaiseEvent WindowActivated(w)
        End Sub

        Friend Sub OnSelectionChanged(w As Window)
            If EventsEnabled <> 0 AndAlso Not InhibitSelectChange Then RaiseEvent SelectionChanged(w)
        End Sub

        Friend Sub OnClosing(w As Window)
            If EventsEnabled <> 0 Then RaiseEvent BeforeWindowClosed(w)
            mWindows.RemoveItem(w)
            If mActiveWindow Is w Then
                mActiveWindow = Nothing
                If mWindows.Count > 0 Then mWindows(mWindows.Count).Activate()
            End If
        End Sub

        Friend Sub ForgetShape(s As Shape)
            For Each w As Window In mWindows
                w.Deselect(s)
            Next
        End Sub
    End Class

    ''' <summary>An application with no windows: Visible is False.</summary>
    Public Class InvisibleApp
        Inherits Application

        Public Sub New()
            Visible = False
        End Sub
    End Class

    Public Class Windows
        Inherits Global.HostStandIns.ItemList(Of Window)

        Default Public ReadOnly Property Item(index As Object) As Window
            Get
                Return mItems(CInt(index) - 1)
            End Get
        End Property
    End Class

    Public Class Window
        Private ReadOnly mApp As Application
        Private ReadOnly mDoc As Document
        Private ReadOnly mType As VisWinTypes
        Private mPage As Page
        Private ReadOnly mSelected As New List(Of Shape)

        Friend Sub New(app As Application, doc As Document, type As VisWinTypes)
            mApp = app
            mDoc = doc
            mType = type
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return mApp
            End Get
        End Property

        Public ReadOnly Property Type As Short
            Get
                Return CShort(mType)
            End Get
        End Property

        Public ReadOnly Property SubType As Short
            Get
                Return CShort(If(mType = VisWinTypes.visDrawing, VisWinSubtypes.visPageWin, 0))
            End Get
        End Property

        Public ReadOnly Property Document As Document
            Get
                Return mDoc
            End Get
        End Property

        ''' <summary>The page shown; turning to another page clears the selection.</summary>
        Public Property Page As Page
            Get
                Return mPage
            End Get
            Set(value As Page)
                If value Is mPage Then Return
                mPage = value
                If mSelected.Count > 0 Then DeselectAll()
            End Set
        End Property

        Public ReadOnly Property Selection As Selection
            Get
                Return New Selection(mSelected)
            End Get
        End Property

        ''' <summary>visSelect and visSubSelect add the shape to the selection, visDeselect removes it, visDeselectAll clears first.</summary>
        Public Sub [Select](SheetObject As Shape, SelectAction As Short)
            If (SelectAction And VisSelectArgs.visDeselectAll) <> 0 Then mSelected.Clear()
            Select Case SelectAction And &HFF
                Case VisSelectArgs.visDeselect
                    mSelected.Remove(SheetObject)
                ' visSubSelect is treated just like visSelect here; Visio uses it to pick a shape
                ' inside a group.
                Case VisSelectArgs.visSelect, VisSelectArgs.visSubSelect
                    If Not mSelected.Contains(SheetObject) Then mSelected.Add(SheetObject)
            End Select
            mApp.OnSelectionChanged(Me)
        End Sub

        Public Sub DeselectAll()
            mSelected.Clear()
            mApp.OnSelectionChanged(Me)
        End Sub

        Friend Sub Deselect(s As Shape)
            If mSelected.Remove(s) Then mApp.OnSelectionChanged(Me)
        End Sub

        Public Sub Activate()
            mApp.OnActivated(Me)
        End Sub

        Public Sub Close()
            If mType = VisWinTypes.visDrawing Then mApp.OnClosing(Me)
        End Sub
    End Class

    Public Class Selection
        Inherits Global.HostStandIns.ItemList(Of Shape)
        Friend Sub New(shapes As IEnumerable(Of Shape))
            mItems.AddRange(shapes)
        End Sub

        Default Public ReadOnly Property Item(index As Object) As Shape
            Get
                Return mItems(CInt(index) - 1)
            End Get
        End Property

        ''' <summary>The first selected shape, or Nothing when nothing is selected.</summary>
        Public ReadOnly Property PrimaryItem As Shape
            Get
                Return If(mItems.Count > 0, mItems(0), Nothing)
            End Get
        End Property

        ''' <summary>
        ''' Only stored; unlike Visio, the value never changes which shapes the selection holds or
        ''' reports.
        ''' </summary>
        Public Property IterationMode As Integer
    End Class

End Namespace
