Imports Visio = Microsoft.Office.Interop.Visio

Friend Class Controller

    Private mApp As Visio.Application
    Public Sub New(ByVal app As Visio.Application)
        Me.mApp = app
    End Sub

    Public ReadOnly Property Application() As Visio.Application
        Get
            Return mApp
        End Get
    End Property

    ''' <summary>
    ''' The form is shown modeless as a child of the diagram window and returned so the caller can
    ''' keep hold of it.
    ''' </summary>
    Public Function SelectRange() As SelectRangeForm
        Dim frmSelectRange As New SelectRangeForm(mApp)
        SetFormToVisioChild(frmSelectRange, mApp)
        frmSelectRange.Show()
        Return frmSelectRange
    End Function

    ''' <summary>
    ''' Builds the shape map and InfoForConvert, then switches off events, selection changes and
    ''' screen updating. It runs AutoShapeConverter with a hidden instance holding a temporary
    ''' document and writes a summary into the page's info shape. Any exception is shown to the user
    ''' instead of propagating, so callers get Nothing on failure as well as on cancel.
    ''' </summary>
    Public Function Convert(ByVal convertRange As ConvertRange, ByVal convertMode As InfoForConvert.eConvertMode) As ConvertLogs
        Dim logs As ConvertLogs = Nothing
        'ClipboardControl生成
        Dim clipCtrl As New ClipboardControl
        Try
            '----待機フォーム生成
            Dim frmWait As New WaitingForm
            Try
                SetFormToVisioChild(frmWait, mApp)
                frmWait.Text = My.Resources.Controller_Convert_WaitFormText

                '---- 変換クラスの生成
                Dim converter As New AutoShapeConverter

                'ShapeMapはマイファイルから取得
                Dim map As New ShapeMap(_Globals.GetAppVersion(convertRange.FileKind), convertRange.FileKind, mApp.Version)
                map.LoadFromXmlFile()

                Dim info As New InfoForConvert(mApp.ActivePage)
                info.ConvertMode = convertMode
                info.ShapeMap = map
                ' Stencils starts empty here; AutoShapeConverter closes every document placed in
                ' it.
                info.Stencils = New System.Collections.Hashtable
                info.FileKind = convertRange.FileKind

                Dim invisibleVis As Microsoft.Office.Interop.Visio.InvisibleApp = Nothing
                Try
                    ' InConvertProc stays True for the whole conversion and is reset in the
                    ' Finally, even when the conversion throws.
                    _Globals.InConvertProc = True
                    mApp.EventsEnabled = 0
                    mApp.InhibitSelectChange = True
                    mApp.ShowChanges = False
                    mApp.OnDataChangeDelay = (-2)
                    mApp.ActivePage.AutoSize = False

                    'InvisibleVisio生成
                    invisibleVis = New Microsoft.Office.Interop.Visio.InvisibleApp
                    'テンポラリドキュメント生成
                    info.TempVisDoc = invisibleVis.Documents.AddEx("", Visio.VisMeasurementSystem.visMSMetric, 64, 0)

                    '---- 変換実施
                    logs = converter.Convert(convertRange, info, frmWait)

                    Dim convertInfo As New ConvertInfoShape(mApp.ActivePage)
                    ' An info shape that already has text gets a line break first, so this entry
                    ' starts on a new line after the earlier ones.
                    If Not convertInfo.Shape.Text = "" Then
                        convertInfo.WriteLine(Nothing, False, False, False, 0)
                    End If
                    convertInfo.WriteLine(" ", False, False, False, 1)
                    convertInfo.Write(String.Format("{0} - {1}", System.IO.Path.GetFileName(convertRange.FullFileName), convertRange.RangeName), False, False, False, 24)
                    convertInfo.WriteLine(" ", False, False, False, 8)
                    convertInfo.Write(My.Resources.Controller_Convert_InfoShape_SourceData, False, False, False, 8)
                    convertInfo.Write(convertRange.FullFileName, False, True, False, 8)
                    convertInfo.WriteLine(String.Format(" - {0}", convertRange.RangeName), False, False, False, 8)
                    convertInfo.Write(My.Resources.Controller_Convert_InfoShape_ConvertDate, False, False, False, 8)
                    convertInfo.Write(Date.Now.ToString, False, True, False, 8)
                Finally
                    ' Cleanup failures are swallowed so the flags below are still reset.
                    ' Saved=True lets the temporary document close without a save prompt, and Quit
                    ' ends the hidden instance.
                    Try
                        mApp.PurgeUndo()
                        mApp.ShowChanges = True
                        mApp.InhibitSelectChange = False

                        'TemporaryVisioDocを閉じる（保存不要）
                        If Not info.TempVisDoc Is Nothing Then
                            info.TempVisDoc.Saved = True
                            info.TempVisDoc.Close()
                        End If

                        If Not invisibleVis Is Nothing Then
                            invisibleVis.Quit()
                        End If
                    Catch ex As Exception
                    End Try

                    _Globals.InConvertProc = False
                    mApp.EventsEnabled = True
                End Try

            Finally
                Try
                    frmWait.Close()
                Catch
                End Try
            End Try

            'ConvertLogが作成されていればファイル名とシート名を作成する
            If Not logs Is Nothing Then
                ' A cancelled or failed conversion leaves logs Nothing, so no log form is queued.
                ' The marker event makes ShowConvertLog run later, after this command returns, and
                ' it is queued only while the application is visible.
                logs.FileName = convertRange.FullFileName
                logs.SheetName = convertRange.RangeName
                If mApp.Visible Then
                    mApp.QueueMarkerEvent(String.Format("/sid={0} /cmd={1}", Constants.SolutionID, Constants.CMD.ShowConvertLog))
                End If
            End If
        Catch ex As Exception
            ShowErrorMessage(ex)
        Finally
        End Try
        Return logs
    End Function

    Public Sub ClearVisioEvents()
    End Sub

    Public Function ShowConvertLog() As ConvertLogForm
        'ログがあり、Visioが表示されているときはフォームを作成する
        If Not _Globals.ConvertLogs Is Nothing And mApp.Visible Then
            Dim frmConvertLog As New ConvertLogForm(_Globals.ConvertLogs, mApp)
            SetFormToVisioChild(frmConvertLog, mApp)
            frmConvertLog.Show()
            frmConvertLog.Refresh()
            frmConvertLog.Activate()
            Return frmConvertLog
        Else
            Return Nothing
        End If
    End Function

    Public Sub ShapeOptimization()
    End Sub

    Public Sub EditShapeMap()
        Dim version As String = Nothing
        Dim count11 As Integer = 0
        Dim count12 As Integer = 0
        Dim countW12 As Integer = 0
        Dim count As Integer = 0

        ' Each kind sets a flag to 1, not adds to it. 11.0 sets count11; 12.0 or 14.0 sets count12
        ' for excel and powerpoint but countW12 for word; other versions set nothing. Example:
        ' excel 14.0, word 12.0 and no powerpoint give 0, 1, 1, so count is 2.
        version = GetAppVersion(ConvertRange.eFileKind.excel)
        If version = "11.0" Then
            count11 = 1
        ElseIf version = "12.0" OrElse version = "14.0" Then
            count12 = 1
        End If

        version = GetAppVersion(ConvertRange.eFileKind.word)
        If version = "11.0" Then
            count11 = 1
        ElseIf version = "12.0" OrElse version = "14.0" Then
            countW12 = 1
        End If

        version = GetAppVersion(ConvertRange.eFileKind.powerpoint)
        If version = "11.0" Then
            count11 = 1
        ElseIf version = "12.0" OrElse version = "14.0" Then
            count12 = 1
        End If

        count = count11 + count12 + countW12
        If count = 0 Then
            MessageBox.Show(My.Resources.Controller_EditShapeMap_NoApplication, My.Resources.Controller_EditShapeMap_ErrTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Dim frmShapeMap As New EditShapeMapForm(mApp, count11, count12, countW12)
        ' Shown modally and disposed as soon as it closes; VersionInfo does the same.
        frmShapeMap.ShowDialog()
        frmShapeMap.Dispose()
    End Sub

    Public Sub VersionInfo()
        Dim frmVersion As New VersionForm
        frmVersion.ShowDialog()
        frmVersion.Dispose()
    End Sub
End Class
