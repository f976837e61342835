Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Visio


''' <summary>
''' Restores the last mode, path and range from UserDefaults and refills the range list whenever the
''' path changes. On OK or a double-click in the list, it saves those choices and passes the file
''' and range to Controller.
''' </summary>
Friend Class SelectRangeForm

    Private mApp As Visio.Application
    Private mUserDefaults As UserDefaults

    Public Sub New(ByVal app As Visio.Application)

        ' この呼び出しは、Windows フォーム デザイナに必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        mApp = app
        mUserDefaults = New UserDefaults()
        mUserDefaults.LoadFromXmlFile()
        ' Order matters: setting txtPath.Text fires txtPath_TextChanged, which fills lstSheet, so
        ' SheetName can only find the saved range after that line.
        Me.ConvertMode = mUserDefaults.ConvertMode
        Me.txtPath.Text = mUserDefaults.FullFileName
        ' If the saved range is not in the list, the selection stays on index 0, which TextChanged
        ' chose.
        Me.SheetName = mUserDefaults.RangeName

    End Sub
    Public Property FileName() As String
        Get
            Return txtPath.Text
        End Get
        Set(ByVal value As String)
            txtPath.Text = value
        End Set
    End Property
    Public Property SheetName() As String
        Get
            ' Nothing here means no range is chosen, and both convert triggers refuse to proceed
            ' on it.
            If lstSheet.SelectedIndex = -1 Then Return Nothing
            Return CStr(lstSheet.Items(lstSheet.SelectedIndex))
        End Get
        Set(ByVal value As String)
            ' Exact string match and the first hit wins; with no match the current selection is
            ' left unchanged.
            For i As Integer = 0 To lstSheet.Items.Count - 1
                If CStr(lstSheet.Items(i)) = value Then
                    lstSheet.SelectedIndex = i
                    Exit For
                End If

            Next
        End Set
    End Property
    Public Property ConvertMode() As InfoForConvert.eConvertMode
        Get
            If rabModeShape.Checked Then Return InfoForConvert.eConvertMode.ToShape
            If rabModeImage.Checked Then Return InfoForConvert.eConvertMode.ToImage
            ' AllCopy is the fallback whenever neither of the other two buttons is checked, and
            ' the setter likewise maps any other value to AllCopy.
            Return InfoForConvert.eConvertMode.AllCopy
        End Get
        Set(ByVal value As InfoForConvert.eConvertMode)
            If value = InfoForConvert.eConvertMode.ToShape Then
                rabModeShape.Checked = True
            ElseIf value = InfoForConvert.eConvertMode.ToImage Then
                rabModeImage.Checked = True
            Else
                rabModeAllCopy.Checked = True
            End If
        End Set
    End Property

    Private Sub btnPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPath.Click
        Dim dlg As New OpenFileDialog()
        Dim filter As String
        Dim listExtensions As Specialized.StringCollection
        Dim listKinds As Specialized.StringCollection

        dlg.FileName = txtPath.Text

        listKinds = New Specialized.StringCollection()
        listExtensions = New Specialized.StringCollection()

        listKinds.Add(My.Resources.SelectRangeForm_btnPath_Click_ExcelBook)
        listExtensions.Add("*.xls;*.xlsx")
        listKinds.Add(My.Resources.SelectRangeForm_btnPath_Click_WordDocument)
        listExtensions.Add("*.doc;*.docx")
        listKinds.Add(My.Resources.SelectRangeForm_btnPath_Click_PowerPointPresentation)
        listExtensions.Add("*.ppt;*.pptx")

        Dim strExtensions As String = ""
        Dim strKinds As String = ""
        Dim strExtensionsAll As String

        strExtensionsAll = ""

        ' With kinds K1, K2, K3 this builds "K1, K2, K3" and
        ' "*.xls;*.xlsx;*.doc;*.docx;*.ppt;*.pptx", giving a first filter entry that matches all
        ' three file types.
        For i As Integer = 0 To listKinds.Count - 1
            If i > 0 Then
                strKinds &= ", "
                strExtensionsAll &= ";"
            End If
            strKinds &= listKinds.Item(i)
            strExtensionsAll &= listExtensions.Item(i)
        Next
        filter = String.Format("{0} ({1})|{1}", strKinds, strExtensionsAll)
        ' Per-kind entries follow the combined one, so the filter has four pairs; with a single
        ' kind the combined entry would already be that kind's entry.
        If listKinds.Count > 1 Then
            For i As Integer = 0 To listKinds.Count - 1
                filter &= "|"
                filter &= String.Format("{0} ({1})|{1}", listKinds.Item(i), listExtensions.Item(i))
            Next
        End If
        dlg.Filter = filter
        If dlg.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            ' Only an OK result changes the path, and that assignment triggers TextChanged, which
            ' re-reads the range names.
            Me.txtPath.Text = dlg.FileName
        End If
        dlg.Dispose()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Warns and keeps the dialog open when no range is selected.
        If Me.SheetName Is Nothing Then
            MessageBox.Show(My.Resources.SelectRangeForm_btnOK_Click_ErrSelectFileKind, My.Resources.SelectRangeForm_btnOK_Click_ErrTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        convert()
    End Sub

    Private Sub lstSheet_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSheet.DoubleClick
        ' A double-click with nothing selected is ignored silently.
        If Me.SheetName Is Nothing Then Return
        convert()
    End Sub

    Private Sub convert()
        ' On a page that already has shapes: Yes converts as is, No first adds a page to the
        ' active document, and Cancel returns before any setting is saved or the form is disabled.
        If mApp.ActivePage.Shapes.Count > 0 Then
            Select Case MessageBox.Show(My.Resources.SelectRangeForm_convert_ConfirmMsg, My.Resources.SelectRangeForm_convert_MsgTitle, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                Case System.Windows.Forms.DialogResult.Yes
                Case System.Windows.Forms.DialogResult.No
                    mApp.ActiveDocument.Pages.Add()
                Case System.Windows.Forms.DialogResult.Cancel
                    Return
            End Select
        End If

        ' Blocks further clicks while the conversion runs; the form is enabled again only to be
        ' closed at the end (Mono ignores Close on a disabled form).
        Me.Enabled = False

        Dim info As ConvertRange
        Dim mode As InfoForConvert.eConvertMode
        Dim controller As Controller

        info = New ConvertRange(Me.FileName, Me.SheetName, ConvertRange.eFileKind.Unknown)
        mode = Me.ConvertMode

        ' Preferences are saved before Controller.Convert runs, so they persist even if the
        ' conversion throws.
        mUserDefaults.ConvertMode = mode
        mUserDefaults.FullFileName = Me.txtPath.Text
        mUserDefaults.RangeName = info.RangeName
        mUserDefaults.SaveToXmlFile()

        controller = New Controller(mApp)
        ' The conversion result is kept in _Globals.ConvertLogs for code outside this form to
        ' read.
        _Globals.ConvertLogs = controller.Convert(info, mode)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Enabled = True
        Me.Close()
    End Sub
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs on every change to the path box, including each keystroke. The list is cleared and
    ''' disabled, and it is refilled and re-enabled only when the file exists and its range names
    ''' were read. A FileEditorOpenException leaves the list empty and disabled without a message.
    ''' </summary>
    Private Sub txtPath_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPath.TextChanged
        Dim rangeInfo As ConvertRange = Nothing
        Dim ranges As String()

        Try
            lstSheet.Enabled = False
            lstSheet.Items.Clear()
            ranges = New String() {}
            If File.Exists(txtPath.Text) Then
                rangeInfo = New ConvertRange(txtPath.Text, "", ConvertRange.eFileKind.Unknown)
                ' Nothing, for a kind with no editor, leaves the list empty.
                ranges = If(getRangeNames(txtPath.Text), ranges)
                For Each range As String In ranges
                    lstSheet.Items.Add(range)
                Next
                If lstSheet.Items.Count > 0 Then
                    lstSheet.SelectedIndex = 0
                End If
                lstSheet.Enabled = True
            End If
        Catch ex As FileEditorRunException
            _Shared.ShowErrorMessage(ex)
        Catch ex As FileEditorOpenException
            'Ignore
        Catch ex As Exception
            _Shared.ShowErrorMessage(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Picks an editor from the file name's kind and returns Nothing when no editor exists. It
    ''' activates the Visio window and then this form, so the dialog ends up in front.
    ''' </summary>
    Private Function getRangeNames(ByVal fullFileName As String) As String()
        Dim range() As String = Nothing

        Dim editor As IFileEditor = Nothing
        Dim kind As ConvertRange.eFileKind
        Try
            kind = ConvertRange.GetFileKindFromFileName(fullFileName)
            editor = ConvertRange.CreateFileEditor(kind)

            mApp.Window.Activate()
            Me.Activate()
            If editor IsNot Nothing Then
                editor.Open(fullFileName, False)

                ' Up to ten attempts, sleeping 500 ms after each failure with that one COM error
                ' code, so the wait is at most about 5 seconds. Any other exception leaves the
                ' method at once.
                For i As Integer = 0 To 9
                    Try
                        range = editor.GetRangeNames
                        Exit For
                    Catch ex As COMException When ex.ErrorCode = -2147418111
                        System.Threading.Thread.Sleep(500)
                    End Try
                Next
            End If
        Finally
            ' Runs on success and failure alike: the editor is disposed and a garbage collection
            ' is forced.
            If editor IsNot Nothing Then editor.Dispose()
            editor = Nothing
            GC.Collect()
        End Try
        Return range
    End Function

    Private Sub SelectRangeForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Hands focus back to the Visio window however the dialog closes, whether through OK,
        ' Cancel or the title bar.
        mApp.Window.Activate()
    End Sub

    Private Sub SelectRangeForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Places the cursor in the path box when the dialog opens.
        txtPath.Select()
    End Sub
End Class
