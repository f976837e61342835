Imports Microsoft.Office.Interop

''' <summary>
''' Each log entry becomes one list row, added in the same order that mLogs is enumerated. The
''' selection handler depends on this so it can map a row index straight back to a log. Closing the
''' form hands focus back to Visio.
''' </summary>
Public Class ConvertLogForm
    Private mLogs As ConvertLogs
    Private mApp As Visio.Application

    ''' <summary>
    ''' The rows and both summary labels are filled only once, here. The first column holds just the
    ''' state icon, followed by the shape name and then the message.
    ''' </summary>
    Public Sub New(ByVal logs As ConvertLogs, ByVal app As Visio.Application)

        InitializeComponent()

        Me.mLogs = logs
        Me.mApp = app

        Me.lblCount.Text = String.Format(My.Resources.ConvertLogForm_New_ConverCount, Me.mLogs.ConvertCount)

        Dim errCount As Integer = 0
        Dim warnCount As Integer = 0

        For Each log As ConvertLog In logs
            Dim item As New ListViewItem

            ' Indexes 0, 1 and 2 follow the error, warning and info key order in ImageList1. Any
            ' other kind gets no icon and is not counted in either total.
            Select Case log.Kind
                Case ConvertLog.LogKings._Error
                    item.StateImageIndex = 0
                    errCount += 1

                Case ConvertLog.LogKings.Warning
                    item.StateImageIndex = 1
                    warnCount += 1

                Case ConvertLog.LogKings.Infomation
                    item.StateImageIndex = 2

            End Select
            item.SubItems.Add(log.AutoShapeData.Name)
            item.SubItems.Add(log.Message)
            Me.lvLogs.Items.Add(item)
        Next

        ' For example, 2 errors and 3 warnings pass (2, 3) to the resource format string.
        Me.lblErrCount.Text = String.Format(My.Resources.ConvertLogForm_New_ErrCount, errCount, warnCount)

    End Sub

    ''' <summary>
    ''' This replaces the designer's Cancel result. Because the button is also the CancelButton,
    ''' pressing Esc reports OK to the caller as well.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub lvLogs_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvLogs.SelectedIndexChanged
        ' Any exception from the Visio calls below is swallowed, so the drawing selection simply
        ' stays as it was.
        Try
            ' MultiSelect is off, so this only returns when the selection has been cleared.
            If Me.lvLogs.SelectedIndices.Count <> 1 Then
                ' 選択なし
                Return
            End If

            Dim index As Integer = Me.lvLogs.SelectedIndices(0)
            Dim autoShapeData = Me.mLogs(index).AutoShapeData
            Dim shape = autoShapeData.DroppedShape
            If shape Is Nothing Then
                Return
            End If

            Dim app = shape.Application
            Dim page = shape.ContainingPage
            Dim doc = page.Document

            ' The shape is selected in every window showing its document, not only in the active
            ' one.
            For Each wnd As Visio.Window In app.Windows
                If wnd.Document Is doc Then
                    wnd.Page = page
                    wnd.DeselectAll()
                    Me.selectShape(wnd, shape)
                End If
            Next

        Catch

        End Try
    End Sub

    ''' <summary>
    ''' The method recurses outward through enclosing groups first, so each group is selected from
    ''' the outermost in. The shape itself is then sub-selected inside its group. The recursion
    ''' stops at a shape whose container is not a group.
    ''' </summary>
    Private Sub selectShape(ByVal window As Visio.Window, ByVal shape As Visio.Shape)
        If shape.ContainingShape.Type = Visio.VisShapeTypes.visTypeGroup Then
            Me.selectShape(window, shape.ContainingShape)
            window.Select(shape, Visio.VisSelectArgs.visSubSelect)

        Else
            window.Select(shape, Visio.VisSelectArgs.visSelect)

        End If

    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim dlg As New SaveFileDialog
        Try
            dlg.Title = My.Resources.ConvertLogForm_btnSave_Click_DialogTitle
            dlg.Filter = My.Resources.ConvertLogForm_btnSave_Click_DialogFileFilter
            ' If building the default name throws, the file name is just left blank.
            Try
                ' For example, FileName "C:\data\flow.xls" and sheet "A/B" give "log_flow_AB.txt".
                dlg.FileName = String.Format("log_{0}_{1}.txt", System.IO.Path.GetFileNameWithoutExtension(Me.mLogs.FileName), Me.replaceSheetName(Me.mLogs.SheetName))
            Catch

            End Try

            If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' Code page 932 is Shift_JIS. Passing False overwrites any existing file.
                Dim writer = New System.IO.StreamWriter(dlg.FileName, False, System.Text.Encoding.GetEncoding(932))
                ' Finally closes the file even if a write fails, and the outer Catch then shows
                ' the error message.
                Try
                    writer.WriteLine(String.Format(My.Resources.ConvertLogForm_btnSave_Click_ConvertFile, Me.mLogs.FileName))
                    writer.WriteLine(String.Format(My.Resources.ConvertLogForm_btnSave_Click_ConvertRange, Me.mLogs.SheetName))
                    writer.WriteLine()

                    writer.WriteLine(Me.lblCount.Text)
                    writer.WriteLine(Me.lblErrCount.Text)
                    writer.WriteLine()

                    For Each log As ConvertLog In Me.mLogs
                        writer.WriteLine(log.ToString)
                    Next
                Finally
                    writer.Close()
                End Try

                Windows.Forms.MessageBox.Show(My.Resources.ConvertLogForm_btnSave_Click_ResultMsg, My.Resources.ConvertLogForm_btnSave_Click_MsgTitle, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
            End If

        Catch ex As Exception
            Windows.Forms.MessageBox.Show(ex.Message, My.Resources.ConvertLogForm_btnSave_Click_MsgTitle, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation)
        Finally
            dlg.Dispose()
        End Try
    End Sub

    Private Function replaceSheetName(ByVal sheetName As String) As String
        ' Every character that Windows forbids in file names is removed.
        Dim invalidChars = System.IO.Path.GetInvalidFileNameChars
        For idx As Integer = 0 To invalidChars.Length - 1
            sheetName = sheetName.Replace(invalidChars(idx), "")
        Next
        Return sheetName
    End Function

    Private Sub ConvertLogForm_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' This brings Visio's active window forward so focus returns to the drawing after the
        ' dialog closes.
        mApp.Window.Activate()
    End Sub
End Class
