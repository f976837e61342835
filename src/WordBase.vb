Imports System.Runtime.InteropServices

''' --------------------------------------------------
''' <summary>
''' Word 基礎クラス
''' </summary>
''' --------------------------------------------------
Friend MustInherit Class WordBase
    Implements IDisposable

    ''' <summary>
    ''' 解放済フラグ
    ''' </summary>
    Private mDisposed As Boolean = False
    ''' <summary>
    ''' Word のオブジェクト
    ''' </summary>
    Protected mWdApplication As Object
    ''' <summary>
    ''' These fields hold the chain Documents, Document, ActiveWindow, Panes, first Pane, Pages.
    ''' Each is its own COM reference, set by AddNewDocument or OpenDocument and released
    ''' child-first by CloseDocument or Dispose.
    ''' </summary>
    Protected mWdDocuments As Object
    Protected mWdDocument As Object
    Protected mWdWindow As Object
    Protected mWdPanes As Object
    Protected mWdPane As Object
    Protected mWdPages As Object

    ''' --------------------------------------------------
    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' --------------------------------------------------
    Protected Sub New()
        Try
            ' The instance is late bound by ProgID, so every member used on these Object fields is
            ' resolved at run time.
            mWdApplication = CreateObject("Word.Application")
        Catch ex As Exception
            ' The original exception is replaced by the resource message, and its detail is not
            ' kept.
            Throw New Exception(My.Resources.WordBase_ErrFailStartWord)
        End Try
        ' Word アプリケーションを可視に設定
        mWdApplication.Visible = True

        ' Word ドキュメント作成
        mWdDocuments = mWdApplication.Documents
    End Sub

    ''' --------------------------------------------------
    ''' <summary>
    ''' Word のバージョンを返す
    ''' </summary>
    ''' <returns>Word バージョン</returns>
    ''' --------------------------------------------------
    Public Function GetVersion() As String
        Return mWdApplication.Version
    End Function

    ''' --------------------------------------------------
    ''' <summary>
    ''' ドキュメントの追加
    ''' </summary>
    ''' --------------------------------------------------
    Public Sub AddNewDocument()
        ' Documents counts every document in this Word instance. Any open one blocks the add, so
        ' CloseDocument must run before another document is added or opened.
        If mWdDocuments.Count > 0 Then
            Throw New Exception(My.Resources.WordBase_ErrOnlyOneOpen)
        End If

        ' 新しい文書の追加
        mWdDocument = mWdDocuments.Add
        ' Called without arguments, Add creates a blank document. Its window's first pane then
        ' supplies the Pages collection.
        mWdWindow = mWdDocument.ActiveWindow
        mWdPanes = mWdWindow.Panes
        ' Word collections start at 1, so this is the first pane.
        mWdPane = mWdPanes.Item(1)
        mWdPages = mWdPane.Pages
    End Sub

    ''' --------------------------------------------------
    ''' <summary>
    ''' ドキュメントを開く
    ''' </summary>
    ''' <param name="fullName">開くワードドキュメントファイル名(フルパス)</param>
    ''' <param name="noFindToSave">ファイルが見つからない場合でも保存する場合、[true]を指定</param>
    ''' --------------------------------------------------
    Public Sub OpenDocument(ByVal fullName As String, ByVal noFindToSave As Boolean)
        If mWdDocuments.Count > 0 Then
            Throw New Exception(My.Resources.WordBase_ErrOnlyOneOpen)
        End If

        ' 開く
        If System.IO.File.Exists(fullName) Then
            ' ファイルがある場合は開く
            mWdDocument = mWdDocuments.Open(fullName)
        Else
            ' ない場合は新しいファイルにコピーする
            If noFindToSave Then
                ' ドキュメントの追加
                mWdDocument = mWdDocuments.Add
                ' 新しいファイルに保存
                mWdDocument.SaveAs(fullName)
            Else
                ' Thrown only when the file is missing and noFindToSave is False. In that case no
                ' document is set.
                Throw New Exception(String.Format(My.Resources.WordBase_ErrNotFoundFile, fullName))
            End If
        End If

        ' Both branches reach here with mWdDocument set, so the same chain is built as in
        ' AddNewDocument.
        mWdWindow = mWdDocument.ActiveWindow
        mWdPanes = mWdWindow.Panes
        mWdPane = mWdPanes.Item(1)
        mWdPages = mWdPane.Pages
    End Sub

    ''' --------------------------------------------------
    ''' <summary>
    ''' リソース解放
    ''' </summary>
    ''' <param name="disposing">dispose 中は[true]</param>
    ''' --------------------------------------------------
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Repeated calls do nothing once mDisposed is True.
        If Not mDisposed Then
            ' COM なインスタンスの開放
            Me.NAR(mWdPages)
            ' Children are released before their parents: Pages, Pane, Panes, then Window.
            mWdPages = Nothing
            Me.NAR(mWdPane)
            mWdPane = Nothing
            Me.NAR(mWdPanes)
            mWdPanes = Nothing
            Me.NAR(mWdWindow)
            mWdWindow = Nothing

            ' True closes the document and quits Word. False only releases the references, leaving
            ' Word running.
            If disposing Then
                ' マネージ リソースの開放処理
                If mWdDocument IsNot Nothing Then
                    ' 保存しないで閉じる
                    mWdDocument.Close(SaveChanges:=0)
                End If
                Me.NAR(mWdDocument)
                mWdDocument = Nothing
                Me.NAR(mWdDocuments)
                mWdDocuments = Nothing

                ' テンプレートの保存動作を抑止
                Dim templates As Object
                ' Each template is marked Saved so Quit does not stop to ask about saving a
                ' changed template.
                templates = mWdApplication.Templates
                For Each template As Object In templates
                    Try
                        ' 保存したことにする
                        template.Saved = True
                    Finally
                        ' The Finally releases each template's reference even when setting Saved
                        ' throws.
                        Me.NAR(template)
                        template = Nothing
                    End Try
                Next
                Me.NAR(templates)
                templates = Nothing

                If mWdApplication IsNot Nothing Then
                    ' Quit ends the Word process before its last reference is released.
                    mWdApplication.Quit()
                End If
                Me.NAR(mWdApplication)
                mWdApplication = Nothing
            Else
                ' マネージ リソースなので破棄しない
                Me.NAR(mWdDocument)
                ' On this path the document stays open and Word is not quit. Only the references
                ' are dropped.
                mWdDocument = Nothing
                Me.NAR(mWdDocuments)
                mWdDocuments = Nothing
                Me.NAR(mWdApplication)
                mWdApplication = Nothing
            End If

            ' アプリケーション終了をある程度待つ
            GC.Collect()
        End If
        ' The GC.Collect above lets the runtime free wrappers still holding Word objects, so the
        ' process can exit.
        mDisposed = True
    End Sub

    ''' --------------------------------------------------
    ''' <summary>
    ''' ドキュメントの保存
    ''' </summary>
    ''' --------------------------------------------------
    Public Sub SaveDocument()
        ' Requires AddNewDocument or OpenDocument first. After CloseDocument the field is Nothing
        ' and this late-bound call fails.
        mWdDocument.Save()
    End Sub

    ''' --------------------------------------------------
    ''' <summary>
    ''' ドキュメントを閉じる
    ''' </summary>
    ''' --------------------------------------------------
    Public Sub CloseDocument()
        ' COM なインスタンスの開放
        Me.NAR(mWdPages)
        ' Unlike Dispose, this keeps Documents and the application. After the close,
        ' Documents.Count can return to 0, so a new document can be added or opened.
        mWdPages = Nothing
        Me.NAR(mWdPane)
        mWdPane = Nothing
        Me.NAR(mWdPanes)
        mWdPanes = Nothing
        Me.NAR(mWdWindow)
        mWdWindow = Nothing

        ' 保存しないで閉じる
        mWdDocument.Close(SaveChanges:=0)
        ' The document is released only after Close, because Close needs the reference.
        Me.NAR(mWdDocument)
        mWdDocument = Nothing
    End Sub

    ''' --------------------------------------------------
    ''' <summary>
    ''' オブジェクトの解放
    ''' </summary>
    ''' <param name="o">解放するオブジェクト</param>
    ''' <remarks>解放するオブジェクトは、[nothing]にする</remarks>
    ''' --------------------------------------------------
    Protected Sub NAR(ByRef o As Object)
        Try
            If o IsNot Nothing AndAlso Marshal.IsComObject(o) Then
                ' This drops the wrapper's COM reference count once.
                Marshal.ReleaseComObject(o)
            End If
        Finally
            ' The variable is cleared even if the release throws. Because it is passed ByRef, the
            ' caller's variable is cleared too.
            o = Nothing
        End Try
    End Sub

#Region " IDisposable のメンバ "

    Public Sub Dispose() Implements IDisposable.Dispose
        ' True takes the full path: close without saving, mark templates saved, quit Word.
        Dispose(True)
        ' Everything is already released, so finalization is not needed.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
