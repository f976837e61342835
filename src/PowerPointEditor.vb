Imports System.Runtime.InteropServices

''' <summary>
''' Raised when the presentation program can neither be attached to nor started.
''' </summary>
Public Class FileEditorRunException
    Inherits Exception
    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub
End Class

''' <summary>
''' Raised by OpenPresentation for any failure, with a message naming the file.
''' </summary>
Public Class FileEditorOpenException
    Inherits Exception
    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub
End Class

''' <summary>
''' Holds one automation session with at most one open presentation; derived classes work through
''' the protected fields, and Dispose closes the presentation and quits the program only if this
''' instance started it.
''' </summary>
Friend MustInherit Class PowerPointBase
    Implements IDisposable

#Region " Variables "

    Private mDisposed As Boolean = False

    Protected mPptApplication As Object

    Protected mPptPresentation As Object

    Protected mPptPresentations As Object

    Protected mPptSlides As Object

    ''' <summary>
    ''' Count of open presentations; both open methods refuse while it is above zero, and
    ''' ClosePresentation lowers it.
    ''' </summary>
    Protected mOpenFiles As Integer

    Protected mCreate As Boolean

    Protected mFileName As String

#End Region

#Region " Constructor "

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub New()
        Try
            ' Attaching to a running instance is tried first and creating one is the fallback;
            ' mCreate records which happened so Dispose quits only a program this object started.
            mPptApplication = GetObject(, "PowerPoint.Application")
            mCreate = False
        Catch ex As Exception
            Try
                mPptApplication = CreateObject("PowerPoint.Application")
                mCreate = True
            Catch exp As Exception
                Throw New FileEditorRunException(My.Resources.PowerPointBase_ErrFailStartPowerPoint)
            End Try
        End Try
        mPptPresentations = mPptApplication.Presentations
        mPptApplication.Visible = True
        mPptApplication.WindowState = 2
        mOpenFiles = 0
    End Sub

#End Region

#Region " Function "

    Public Function GetVersion() As String
        Return mPptApplication.Version
    End Function

    Public Sub AddNewPresentaion()
        If mOpenFiles > 0 Then
            Throw New Exception(My.Resources.PowerPointBase_ErrOnlyOneOpen)
        End If
        ' A blank presentation counts as the single open file just like an opened one.
        mPptPresentation = mPptPresentations.Add()
        mPptSlides = mPptPresentation.Slides
        mOpenFiles += 1
    End Sub

    Public Sub OpenPresentation(ByVal fullName As String, ByVal noFindToSave As Boolean, ByVal blnReadOnly As Boolean)
        Try
            If mOpenFiles > 0 Then
                Throw New Exception(My.Resources.PowerPointBase_ErrOnlyOneOpen)
            End If
            ' A missing file is either created and saved under that name or rejected, depending on
            ' noFindToSave.
            If System.IO.File.Exists(fullName) Then
                mPptApplication.Visible = True
                mPptPresentation = mPptPresentations.Open(fullName, blnReadOnly)
            Else
                If noFindToSave Then
                    mPptPresentation = mPptPresentations.Add
                    mPptPresentation.SaveAs(fullName)
                Else
                    Throw New Exception(String.Format(My.Resources.PowerPointBase_ErrNotFoundFile, fullName))
                End If
            End If
            mPptSlides = mPptPresentation.Slides
            mOpenFiles += 1
            mFileName = fullName
        Catch ex As Exception
            ' Every failure in the block, including the one-open check, surfaces as
            ' FileEditorOpenException, and the original exception is not kept. A presentation
            ' added or opened here but not counted is closed again.
            If mOpenFiles = 0 AndAlso mPptPresentation IsNot Nothing Then
                mPptPresentation.Close()
                NAR(mPptPresentation)
            End If
            Throw New FileEditorOpenException(String.Format(My.Resources.PowerPointBase_ErrFailOpenFile, fullName))
        End Try
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If mDisposed = False Then
            ' Closing and quitting happen only on an explicit Dispose; the reference release below
            ' runs in both cases, children before parents.
            If disposing = True Then
                If Not mPptPresentation Is Nothing Then
                    mPptPresentation.Close()
                End If
                If mCreate = True AndAlso Not mPptApplication Is Nothing Then
                    mPptApplication.Quit()
                End If
            End If
            NAR(mPptSlides)
            mPptSlides = Nothing
            NAR(mPptPresentation)
            mPptPresentation = Nothing
            NAR(mPptPresentations)
            mPptPresentations = Nothing
            NAR(mPptApplication)
            mPptApplication = Nothing
            ' Forces a collection so the released runtime wrappers are finalized promptly.
            GC.Collect()
        End If
        mDisposed = True
    End Sub

    Public Sub SaveWPresentation()
        mPptPresentation.Save()
    End Sub

    ''' <summary>
    ''' Slides are released before the presentation is closed; afterwards another file may be
    ''' opened.
    ''' </summary>
    Public Sub ClosePresentation()
        NAR(mPptSlides)
        mPptSlides = Nothing
        mPptPresentation.Close()
        NAR(mPptPresentation)
        mPptPresentation = Nothing
        mOpenFiles -= 1
    End Sub

    Protected Sub NAR(ByRef o As Object)
        Try
            If o IsNot Nothing AndAlso Marshal.IsComObject(o) Then
                Marshal.ReleaseComObject(o)
            End If
        Finally
            ' The Finally clears the caller's variable through ByRef even if the release throws.
            o = Nothing
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
