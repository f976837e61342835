Imports System.Windows.Forms

''' <summary>
''' Edits one shape map at a time, chosen by the application combo box, against a stencil list that
''' stays loaded across application switches. A private stencil file picked by the user temporarily
''' replaces that list. mChange records unsaved edits so that switching application can ask the user
''' whether to save. The Cancel button closes the form without saving, because the designer sets its
''' DialogResult to Cancel.
''' </summary>
Public Class EditShapeMapForm
    'Visio application
    Private mVisApp As Microsoft.Office.Interop.Visio.Application

    'Information about shape mapping
    Private mShapeMap As ShapeMap

    'Information about stencil
    Private mStencilInfos As StencilInfoCollection

    'Information about stencil selected by user(not include in default stencil)
    Private mUserStencilInfo As StencilInfo = Nothing

    'Flag for showing the value is changed.
    Private mChange As Boolean

    'Index number for app change combo box
    Private mAppComboIndex As Integer

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="visApp">Visio application object</param>
    ''' <param name="exlpptword2003">Excel/PowerPoint/Word 2003 export available flag</param>
    ''' <param name="exlppt2007">Excel/PowerPoint 2007 2010 export available flag</param>
    ''' <param name="word2007">Word 2007 2010 export available flag</param>
    Public Sub New(ByVal visApp As Microsoft.Office.Interop.Visio.Application, ByVal exlpptword2003 As Integer, ByVal exlppt2007 As Integer, ByVal word2007 As Integer)
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        mVisApp = visApp

        ' The combo box must be filled before the next line reads its SelectedIndex, which
        ' setAppComboBox sets to 0 whenever it adds at least one item.
        setAppComboBox(exlpptword2003, exlppt2007, word2007)

        ' The first entry gives the version and file kind of the first map shown, and the stencil
        ' list is built on this first load.
        Dim selItem As cMapApplicationItem = Me.cmbApp.Items(Me.cmbApp.SelectedIndex)
        setMappingInfo(selItem.Version, selItem.FileKind, True)

    End Sub

    ''' <summary>
    ''' Set application  combo box
    ''' </summary>
    ''' <param name="exlpptword2003">Excel/PowerPoint/Word 2003 export available flag</param>
    ''' <param name="exlppt2007">Excel/PowerPoint 2007 2010 export available flag</param>
    ''' <param name="word2007">Word 2007 2010 export available flag</param>
    Private Sub setAppComboBox(ByVal exlpptword2003 As Integer, ByVal exlppt2007 As Integer, ByVal word2007 As Integer)
        Dim item As cMapApplicationItem = Nothing
        ' Each flag adds an entry only when it equals exactly 1. With flags (0, 1, 1), index 0 is
        ' "Excel, PowerPoint 2007 2010" (12.0, unknown) and index 1 is "Word 2007 2010" (12.0,
        ' word), so two entries can share a version and differ only in FileKind.
        If exlpptword2003 = 1 Then
            item = New cMapApplicationItem()
            item.Text = "Excel, PowerPoint, Word 2003"
            item.Version = "11.0"
            item.FileKind = FlowchartConverter.ConvertRange.eFileKind.unknown
            Me.cmbApp.Items.Add(item)
        End If
        If exlppt2007 = 1 Then
            item = New cMapApplicationItem()
            item.Text = "Excel, PowerPoint 2007 2010"
            item.Version = "12.0"
            item.FileKind = FlowchartConverter.ConvertRange.eFileKind.unknown
            Me.cmbApp.Items.Add(item)
        End If
        If word2007 = 1 Then
            item = New cMapApplicationItem()
            item.Text = "Word 2007 2010"
            item.Version = "12.0"
            item.FileKind = FlowchartConverter.ConvertRange.eFileKind.word
            Me.cmbApp.Items.Add(item)
        End If
        ' mAppComboIndex is set to match the initial selection so that the SelectedIndexChanged
        ' event raised here returns early instead of prompting or reloading.
        If Me.cmbApp.Items.Count > 0 Then
            Me.cmbApp.SelectedIndex = 0
            Me.mAppComboIndex = 0
        End If

    End Sub

    ''' <summary>
    ''' Set mapping information to user object
    ''' </summary>
    Public Sub setMappingInfo(ByVal version As String, ByVal fileKind As FlowchartConverter.ConvertRange.eFileKind, Optional setStencilInfoList As Boolean = True)
        ' A new map replaces the old one, so any unsaved edits to the previous map are lost unless
        ' they were saved first.
        Me.mShapeMap = New ShapeMap(version, fileKind, version)
        Me.mShapeMap.LoadFromXmlFile()

        ' The shape map list is refreshed on every call, but the stencil lists are rebuilt only
        ' when setStencilInfoList is True.
        Me.setMappingInfoList()

        'Get enable stencil list
        If (setStencilInfoList = True) Then
            Me.mStencilInfos = New StencilInfoCollection()
            Me.mStencilInfos.LoadFromXmlFile()
            ' The cached stencil list is rebuilt from the install folder when it is empty or when
            ' its first entry has no universal master names. setProc reads those universal names.
            If Me.mStencilInfos.Count = 0 OrElse Me.mStencilInfos.Item(0).MasterNamesU.Count = 0 Then
                ' getStencilInfos returns Nothing when the user cancels the scan. In that case
                ' nothing is saved, so the next load scans again.
                Me.mStencilInfos = Me.getStencilInfos(Me.mVisApp)
                If (Me.mStencilInfos IsNot Nothing) Then
                    Me.mStencilInfos.SaveToXmlFile()
                Else
                    'mStencilInfos = nothing then reading stencils was canceled
                    Me.mStencilInfos = New StencilInfoCollection
                End If
            End If
            ' This clears both stencil lists and selects the first stencil, which fills the shape
            ' list through lvStencil_SelectedIndexChanged.
            Me.setStencilInfoList()
        End If

        ' Loading counts as no change, so the confirmation in cmbApp_SelectedIndexChanged appears
        ' only after Set, Clear or Reset.
        Me.mChange = False

    End Sub

    'Set mappring information list to screen
    Private Sub setMappingInfoList()
        'List clear
        lvShapeMap.Items.Clear()

        Dim li As ListViewItem
        ' List rows are added in map order, so a row index is also the index into mShapeMap.
        ' setProc and btnClear_Click rely on this.
        For Each SMItem As ShapeMapItem In Me.mShapeMap
            li = lvShapeMap.Items.Add(SMItem.Name)
            li.SubItems.Add(SMItem.StencilTitle)
            li.SubItems.Add(SMItem.ShapeName)
        Next

        'select leading item
        If lvShapeMap.SelectedIndices.Count = 0 And lvShapeMap.Items.Count > 0 Then
            ' The first row is selected so that Set and Clear have a target without a click.
            lvShapeMap.Items(0).Selected = True
        End If
    End Sub

    'Set stencil information list to screen
    Private Sub setStencilInfoList()

        'List clear
        Me.lvStencil.Items.Clear()
        ' The shape list is cleared separately because clearing lvStencil alone may not raise a
        ' selection change that would empty it.
        Me.lvShape.Items.Clear()

        Dim li As ListViewItem
        ' As with the map list, a stencil row index equals the index into mStencilInfos.
        For Each sInfo As StencilInfo In Me.mStencilInfos
            li = Me.lvStencil.Items.Add(sInfo.Title)
            li.SubItems.Add(sInfo.Name)
        Next

        'select leading item
        If Me.lvStencil.SelectedIndices.Count = 0 And Me.lvStencil.Items.Count > 0 Then
            Me.lvStencil.Items(0).Selected = True
        End If
    End Sub

    'Stencil selection change process
    Private Sub lvStencil_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvStencil.SelectedIndexChanged
        ' While a user stencil file is active, any selected row shows that file's masters,
        ' whatever its index.
        Me.lvShape.Items.Clear()

        If Me.lvStencil.SelectedIndices.Count > 0 Then
            Dim sInfo As StencilInfo
            If (Me.mUserStencilInfo Is Nothing) Then
                sInfo = Me.mStencilInfos(Me.lvStencil.SelectedIndices(0))
            Else
                sInfo = Me.mUserStencilInfo
            End If
            Dim li As ListViewItem
            For Each Shape As String In sInfo.MasterNames
                li = Me.lvShape.Items.Add(Shape)
            Next

            'select leading item
            If Me.lvShape.SelectedIndices.Count = 0 And Me.lvShape.Items.Count > 0 Then
                Me.lvShape.Items(0).Selected = True
            End If
        End If
    End Sub

    'Get shape set from stencil set in Visio
    Private Function getStencilInfos(ByVal visApp As Microsoft.Office.Interop.Visio.Application) As StencilInfoCollection
        ' The waiting form shows progress and lets the user cancel, which is checked after each
        ' stencil.
        Dim f As WaitingForm = New WaitingForm()
        f.Text = My.Resources.EditShapeMapForm_getStencilInfos_WaitFormText
        f.lblText.Text = My.Resources.EditShapeMapForm_getStencilInfos_WaitFormLblText

        Dim result As StencilInfoCollection = New StencilInfoCollection
        Try
            ' Stencil files are searched only in this fixed subfolder of the current Visio install
            ' path, without recursion.
            Dim stencilDir As String = Solrivel.Shared.InstallChecker.Visio_CurrentVersionInstallPath() & "1041\"
            Dim stencilNames() As String = IO.Directory.GetFiles(stencilDir, "*.vss")
            If Not stencilNames Is Nothing AndAlso stencilNames.Length > 0 Then
                'set progress bar max
                f.ProgressBar1.Maximum = stencilNames.Length

                'Show waiting form
                f.Show()
                f.Refresh()
                f.Activate()

                Dim sInfo As StencilInfo
                'get stencil information
                For idx As Integer = 0 To stencilNames.Length - 1
                    sInfo = getStencilInfo(visApp, stencilNames(idx))
                    result.Add(sInfo)
                    f.lblCnt.Text = CStr(idx + 1) & "/" & CStr(stencilNames.Length) & " " & sInfo.Title

                    'advance progress bar
                    f.ProgressBar1.Value = idx + 1
                    ' DoEvents lets the waiting form repaint and handle a Cancel click while this
                    ' loop runs on the UI thread.
                    Application.DoEvents()
                    If f.Cancel = True Then
                        ' On cancel the partial result is discarded, and the Finally block still
                        ' closes the waiting form.
                        Return Nothing
                    End If
                Next
            Else
                ' When no stencil is found, the user is warned and an empty collection is
                ' returned, which setMappingInfo then saves as the cache.
                MessageBox.Show(My.Resources.EditShapeMapForm_getStencilInfos_ErrNotFountStencil, My.Resources.EditShapeMapForm_getStencilInfos_MsgTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Finally
            Try
                ' Errors while closing the waiting form are ignored so they cannot hide the result
                ' or the original exception.
                f.Close()
            Catch
                'dummy
            End Try
        End Try

        Return result
    End Function

    'Get shape set from one stencil
    Private Function getStencilInfo(ByVal visApp As Microsoft.Office.Interop.Visio.Application, ByVal vssPath As String) As StencilInfo
        Dim info As StencilInfo = New StencilInfo
        Dim masterNames As Array = Nothing
        Dim masterNamesU As Array = Nothing
        info.FullName = vssPath
        info.Name = System.IO.Path.GetFileName(vssPath)
        ' The stencil is opened hidden so the scan does not show windows. It is closed again
        ' before returning.
        Dim vsDoc As Microsoft.Office.Interop.Visio.Document = visApp.Documents.OpenEx(info.FullName, Microsoft.Office.Interop.Visio.VisOpenSaveArgs.visOpenHidden)
        info.Title = vsDoc.Title
        ' An empty document title falls back to the file name without extension, for example
        ' "Basic.vss" becomes "Basic".
        If info.Title = "" Then
            info.Title = System.IO.Path.GetFileNameWithoutExtension(vssPath)
        End If
        ' Display names and universal names are read into parallel lists. setProc assumes both
        ' have the same order and length.
        vsDoc.Masters.GetNames(masterNames)
        vsDoc.Masters.GetNamesU(masterNamesU)
        For Each nm As String In masterNames
            info.MasterNames.Add(nm)
        Next
        For Each nm As String In masterNamesU
            info.MasterNamesU.Add(nm)
        Next
        ' Close is not in a Finally block, so an exception while reading masters leaves the hidden
        ' document open.
        vsDoc.Close()

        Return info
    End Function

    'Set stencil information to shape map information
    Private Sub btnSet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSet.Click
        ' The form is marked changed even when setProc returns without assigning anything.
        setProc()
        Me.mChange = True
    End Sub

    'Double clicked shape
    Private Sub lvShape_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvShape.MouseDoubleClick
        setProc()
        Me.mChange = True
    End Sub

    'Set selected shape to shape map
    Private Sub setProc()
        ' Assignment needs exactly one map row and one shape row. Both lists have MultiSelect off,
        ' so a count of 1 means a row is selected.
        If (Me.lvShapeMap.SelectedIndices.Count = 1 And Me.lvShape.SelectedIndices.Count = 1) Then
            Dim sInfo As StencilInfo
            If (Me.mUserStencilInfo Is Nothing) Then
                ' Without a user file, a stencil row must also be selected to find the StencilInfo
                ' that the shape rows belong to.
                If (Me.lvStencil.SelectedIndices.Count <> 1) Then
                    Return
                End If
                Dim selStencilIdx As Integer = Me.lvStencil.SelectedIndices(0)
                sInfo = Me.mStencilInfos(selStencilIdx)
            Else
                sInfo = Me.mUserStencilInfo
            End If
            Dim selSmapIdx As Integer = Me.lvShapeMap.SelectedIndices(0)
            Dim selShapeIdx As Integer = Me.lvShape.SelectedIndices(0)
            Dim SMItem As ShapeMapItem = Me.mShapeMap.Item(selSmapIdx)
            ' Install-folder stencils are stored by file name only. A user-picked stencil is
            ' stored by full path, because it can be anywhere.
            If (Me.mUserStencilInfo Is Nothing) Then
                SMItem.StencilFileName = sInfo.Name
            Else
                SMItem.StencilFileName = sInfo.FullName
            End If
            SMItem.StencilTitle = sInfo.Title
            ' The shape row index picks both names. For example, row 2 gives MasterNames(2) for
            ' display and MasterNamesU(2) as the universal name.
            SMItem.ShapeName = sInfo.MasterNames(selShapeIdx)
            SMItem.ShapeNameU = sInfo.MasterNamesU(selShapeIdx)
            Dim li As ListViewItem = Me.lvShapeMap.Items(selSmapIdx)
            li.SubItems(1).Text = SMItem.StencilTitle
            li.SubItems(2).Text = SMItem.ShapeName
        End If

    End Sub

    'Clear button clicked
    Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        ' Clearing empties all four mapping fields of the selected row and its two displayed
        ' columns.
        If (Me.lvShapeMap.SelectedIndices.Count = 1) Then
            Dim selSmapIdx As Integer = Me.lvShapeMap.SelectedIndices(0)
            Dim SMItem As ShapeMapItem = Me.mShapeMap.Item(selSmapIdx)
            SMItem.StencilFileName = ""
            SMItem.StencilTitle = ""
            SMItem.ShapeName = ""
            SMItem.ShapeNameU = ""
            Dim li As ListViewItem = Me.lvShapeMap.Items(selSmapIdx)
            li.SubItems(1).Text = SMItem.StencilTitle
            li.SubItems(2).Text = SMItem.ShapeName
            Me.mChange = True
        End If
    End Sub

    'OK button clicked
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' The map is saved whether or not mChange is set.
        Me.mShapeMap.SaveToXmlFile()
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    'Reset button clicked
    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click
        Try
            ' Reset reloads the map from the system folder path into the current map object,
            ' keeping its version and file kind.
            Dim path As String = _Shared.GetSystemFolderPath()

            Me.mShapeMap.LoadFromXmlFile(path)

            Me.setMappingInfoList()

            ' A reset is an unsaved change until OK, or until Yes is chosen when switching
            ' application.
            Me.mChange = True

        Catch ex As Exception
            _Shared.ShowErrorMessage(ex)
        End Try
    End Sub

    'Button of Pick File clicked
    Private Sub btnFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFile.Click
        ' The button toggles between two modes. While mUserStencilInfo is Nothing it picks a
        ' stencil file; otherwise it returns to the installed stencil list.
        If (Me.mUserStencilInfo Is Nothing) Then
            '-----------------------------------------------------------
            'mUserStencilInfo is empty then select from dialog
            '-----------------------------------------------------------
            Dim f As OpenFileDialog = New OpenFileDialog
            f.Filter = My.Resources.EditShapeMapForm_btnFile_Click_DialogFileFilter
            If (f.ShowDialog = System.Windows.Forms.DialogResult.OK) Then
                ' The picked file is read at once and takes over lvStencil as a single row, so
                ' later selections resolve to mUserStencilInfo.
                Me.mUserStencilInfo = Me.getStencilInfo(Me.mVisApp, f.FileName)

                Me.lvStencil.Items.Clear()
                Me.lvShape.Items.Clear()
                ' Selecting row 0 raises lvStencil_SelectedIndexChanged, which fills lvShape from
                ' the user file.
                Me.lvStencil.Items.Add(Me.mUserStencilInfo.Title)
                Me.lvStencil.Items(0).Selected = True

                Me.btnFile.Text = My.Resources.EditShapeMapForm_btnFile_Click_BtnTextVisio
            End If
            f.Dispose()
        Else
            '-----------------------------------------------------------
            'This button means clear selection of Visio(vss) file
            '-----------------------------------------------------------
            Me.mUserStencilInfo = Nothing
            ' mUserStencilInfo must be Nothing before this call, because the selection event
            ' raised here checks it to choose mStencilInfos.
            Me.setStencilInfoList()
            Me.btnFile.Text = My.Resources.EditShapeMapForm_btnFile_Click_BtnTextFile
        End If
    End Sub

    'Application combo change process
    Private Sub cmbApp_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbApp.SelectedIndexChanged
        ' Resetting SelectedIndex after Cancel raises this event again. That nested call finds the
        ' indexes equal and returns here.
        If (Me.mAppComboIndex = Me.cmbApp.SelectedIndex) Then
            'When same application selected, nothink
            Return
        End If

        If (Me.mChange = True) Then
            Dim ret As DialogResult = MessageBox.Show(My.Resources.EditShapeMapForm_cmbApp_SelectedIndexChanged_ConfrmMsg, My.Resources.EditShapeMapForm_cmbApp_SelectedIndexChanged_ConfrmTitle, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            If (ret = Windows.Forms.DialogResult.Cancel) Then
                ' Cancel restores the previous entry and keeps the current map and its unsaved
                ' edits.
                Me.cmbApp.SelectedIndex = Me.mAppComboIndex
                Return
            ElseIf (ret = Windows.Forms.DialogResult.Yes) Then
                ' Yes saves the current map. No drops its edits, because setMappingInfo below
                ' replaces the map.
                Me.mShapeMap.SaveToXmlFile()
            End If
        End If

        Dim selectedItem As cMapApplicationItem = Me.cmbApp.Items(Me.cmbApp.SelectedIndex)
        ' The index is stored before loading so that it always matches the map now shown.
        Me.mAppComboIndex = Me.cmbApp.SelectedIndex
        ' False keeps the current stencil lists, including any picked user file, and reloads only
        ' the shape map.
        setMappingInfo(selectedItem.Version, selectedItem.FileKind, False)
    End Sub
End Class
