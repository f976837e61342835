Imports Visio = Microsoft.Office.Interop.Visio

Public Class AutoShapeConverter
    ''' <summary>
    ''' Converts one range in stages: it measures paste scaling, opens the source file, names and
    ''' sets up the page, converts the shapes, then links connectors and gathers logs. It returns
    ''' Nothing when the user cancels on the wait form. Failures while opening or converting are
    ''' rethrown as ApplicationException, with the file kind name before the resource text and the
    ''' original message after it.
    ''' </summary>
    Public Function Convert(ByVal convertRange As ConvertRange, ByVal info As InfoForConvert, ByVal waitFrm As WaitingForm) As ConvertLogs
        waitFrm.lblText.Text = My.Resources.AutoShapeConverter_Convert_WaitFormLblText
        waitFrm.Show()
        waitFrm.Refresh()
        waitFrm.Activate()
        Dim allDatas As AutoShapeDatas
        Dim logs As ConvertLogs = Nothing
        Dim editor As IFileEditor = Nothing
        Dim rangeInfo As New RangeData
        Try
            rangeInfo.Name = convertRange.RangeName
            Try
                editor = convertRange.CreateFileEditor()
                ' Turning screen updating on briefly and pumping messages lets the diagram window
                ' repaint and take focus before updating is switched off again for the rest of the
                ' work.
                info.Page.Application.ShowChanges = True
                info.Page.Application.Window.Activate()
                System.Windows.Forms.Application.DoEvents()
                info.Page.Application.ShowChanges = False

                '各AutoShapeの縦横比と貼り付け後のサイズの倍率を取得する（見えないところでオートシェイプを貼り付ける）
                CalcShapeSizeRatio(editor, info)

                'プロットデータを読み込んで行く
                editor.Open(convertRange.FullFileName, False)
                'ファイルエディタをinfoに設定
                info.FileEditor = editor
                rangeInfo.RangeKindName = editor.GetRangeKindName()
                Dim rangeNames As String() = editor.GetRangeNames()
                ' Index is 1-based; a name missing from the list makes IndexOf return -1, so Index
                ' becomes 0. The last fallback page name in setVisioPage uses it.
                rangeInfo.Index = Array.IndexOf(rangeNames, rangeInfo.Name) + 1
                rangeInfo.PageSetupData = editor.GetPageSetupData(convertRange.RangeName)
            Catch ex As Exception
                Throw New ApplicationException(convertRange.FileKindName & " " & My.Resources.AutoShapeConverter_Convert_ErrGetPageSetupData & _
                                                System.Environment.NewLine & System.Environment.NewLine & ex.Message)
            End Try
            ' Page naming and setup run outside the rethrowing Try, because setVisioPage records
            ' its own failures in the page setup log.
            setVisioPage(info.Page, rangeInfo)
            info.SetPageInfo()
            Try
                '元データ読み込みと変換直後のオートシェイプ
                rangeInfo.AutoShapeDatas = editor.ConvertAutoShapes(rangeInfo.Name, waitFrm, info)
                If waitFrm.Cancel Then Return Nothing
                ' With more than one selected shape in AllCopy mode, one Paste and one
                ' SetTransform follow the per-shape conversion.
                If info.SelectCount > 1 AndAlso info.ConvertMode = InfoForConvert.eConvertMode.AllCopy Then
                    info.Paste()
                    info.SetTransform()
                End If
            Catch ex As Exception
                Throw New ApplicationException(convertRange.FileKindName & " " & My.Resources.AutoShapeConverter_Convert_ErrConvertAutoShapes & _
                                                System.Environment.NewLine & System.Environment.NewLine & ex.Message)
            Finally
                ' Runs on success, failure or cancel, so every stencil document opened during
                ' conversion is closed.
                For Each vsDoc As Microsoft.Office.Interop.Visio.Document In info.Stencils.Values
                    vsDoc.Close()
                Next
                If rangeInfo.AutoShapeDatas IsNot Nothing Then rangeInfo.AutoShapeDatas.DisposeClipboardControl()
            End Try
        Finally
            ' Runs even when an exception escapes, and the forced collection after it reclaims
            ' metafile resources held by released objects. editor is Nothing when creating it failed.
            If editor IsNot Nothing Then editor.Dispose()
            editor = Nothing
            ' metafileのリソース開放漏れがはげしい
            GC.Collect()
        End Try
        ' Connectors are rebuilt only after every shape exists, and each item gets the full set
        ' from GetAllDatas. Each step pumps messages so Cancel on the wait form is seen;
        ' cancelling returns Nothing and drops the logs.
        allDatas = rangeInfo.AutoShapeDatas.GetAllDatas()
        '次に矢印、つまりコネクタの表現を再現
        For Each data As AutoShapeData In rangeInfo.AutoShapeDatas
            data.ConnectVisioShapes(allDatas, info.Page)
            System.Windows.Forms.Application.DoEvents()
            If waitFrm.Cancel Then Return Nothing
        Next
        logs = rangeInfo.GetConvertLogs
        'AllSelectではないなら、エラーログを書き込む
        If info.ConvertMode = InfoForConvert.eConvertMode.AllCopy AndAlso info.ErrAllSelect Then
            Dim notTargetLog As New ConvertLog
            notTargetLog.Message = My.Resources.AutoShapeConverter_Convert_ErrNotTargetShapes
            notTargetLog.AutoShapeData = New AutoShapeData
            notTargetLog.Kind = ConvertLog.LogKings.Warning
            logs.Add(notTargetLog)
        End If
        Return logs
    End Function

    ''' <summary>
    ''' 各AutoShapeの縦横比と貼り付け後のサイズの倍率を取得する
    ''' </summary>
    Private Sub CalcShapeSizeRatio(ByVal editor As IFileEditor, ByVal info As InfoForConvert)
        Dim bufShape As Visio.Shape = Nothing
        Dim shapeSize As Single = 72
        Dim RatioX As Double = 0
        Dim RatioY As Double = 0
        ' Has the editor copy a new 72 by 72 shape and pastes it; the pasted shape is the page's
        ' last. Its Width and Height in internal units are handed back to the editor under the
        ' same first argument 1. The probe shape is deleted so it does not stay in the diagram.
        ' This runs before the source file is opened.
        editor.CopyNewAutoShape(1, shapeSize, shapeSize)
        info.Paste()
        bufShape = info.Page.Shapes(info.Page.Shapes.Count)
        RatioX = bufShape.Cells("Width").ResultIU
        RatioY = bufShape.Cells("Height").ResultIU
        bufShape.Delete()
        editor.SetAutoShapeSizeRatio(1, RatioX, RatioY)
    End Sub

    ''' <summary>
    ''' Tries three names in turn: the range name, then the range name with a leading underscore,
    ''' then a resource pattern built from the range kind and Index. Each fallback that succeeds
    ''' adds a warning. If even the last one throws, the outer Catch logs an error and page setup is
    ''' skipped.
    ''' </summary>
    Private Sub setVisioPage(ByVal page As Visio.Page, ByVal rangeInfo As RangeData)
        Try
            Dim pageName As String
            Dim pageNames As System.Array = Nothing
            page.Document.Pages.GetNames(pageNames)
            pageName = renameRepeatPageName(pageNames, rangeInfo.Name, page.Name)
            Try
                If Not (page.Name = pageName) Then page.Name = pageName
            Catch
                pageName = renameRepeatPageName(pageNames, String.Format("_{0}", rangeInfo.Name), page.Name)
                Try
                    page.Name = pageName
                    Dim warnLog As New ConvertLog
                    warnLog.Kind = ConvertLog.LogKings.Warning
                    warnLog.Message = My.Resources.AutoShapeConverter_setVisioPage_ErrRenamePageUnderScore
                    If rangeInfo.PageSetupData IsNot Nothing Then rangeInfo.PageSetupData.ConvertLogs.Add(warnLog)
                Catch
                    pageName = renameRepeatPageName(pageNames, String.Format(My.Resources.AutoShapeConverter_setVisioPage_PageNameIndex, rangeInfo.RangeKindName, rangeInfo.Index), page.Name)
                    page.Name = pageName
                    Dim warnLog As New ConvertLog
                    warnLog.Kind = ConvertLog.LogKings.Warning
                    warnLog.Message = String.Format(My.Resources.AutoShapeConverter_setVisioPage_ErrRenamePageIndex, rangeInfo.RangeKindName)
                    If rangeInfo.PageSetupData IsNot Nothing Then rangeInfo.PageSetupData.ConvertLogs.Add(warnLog)
                End Try
            End Try
            If rangeInfo.PageSetupData IsNot Nothing Then rangeInfo.PageSetupData.ConvertToVisioPage(page)
        Catch ex As Exception
            Dim errLog As New ConvertLog
            errLog.Kind = ConvertLog.LogKings._Error
            errLog.Message = My.Resources.AutoShapeConverter_setVisioPage_ErrCommon & ex.Message
            If rangeInfo.PageSetupData IsNot Nothing Then rangeInfo.PageSetupData.ConvertLogs.Add(errLog)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the base name if it is already the current page name or is unused; otherwise it
    ''' appends _2, _3 and so on until a name is free. Example: with Sheet1 and Sheet1_2 taken, base
    ''' Sheet1 and current Page-1, Sheet1_2 is skipped and Sheet1_3 is returned. A candidate equal
    ''' to the current page name is returned at once, since the page already holds it.
    ''' </summary>
    Private Function renameRepeatPageName(ByVal pageNames As System.Array, ByVal basePageName As String, ByVal currentPageName As String) As String
        If basePageName = currentPageName Then Return basePageName
        If Array.IndexOf(pageNames, basePageName) = -1 Then Return basePageName
        Dim updatePageName As String = basePageName
        Dim i As Integer = 1
        Do While Array.IndexOf(pageNames, updatePageName) >= 0
            i += 1
            updatePageName = String.Format("{0}_{1}", basePageName, i)
            If updatePageName = currentPageName Then Return updatePageName
        Loop
        Return updatePageName
    End Function

End Class
