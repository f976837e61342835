Option Explicit On

Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Visio

''' <summary>
''' Wraps an Excel workbook driven through late-bound COM calls (mXlsApplication, mXlsWorkbook and
''' mXlsWorkSheets come from ExcelBase) and serves the IFileEditor calls. It reads drawing shapes
''' into AutoShapeData objects, drives their conversion, and puts Excel shapes or text on the
''' clipboard for pasting into Visio. Much of the behaviour branches on the version string captured
''' in the constructor. "11.0" takes the per-character text path. "12.0", "14.0" and "15.0" take the
''' filtering, zoom and TextFrame2 paths.
''' </summary>
Friend Class ExcelFileEditor
    Inherits ExcelBase

    Implements IFileEditor

    ' enum定数

    Enum XlHAlign

        ''' <summary>
        ''' These values are compared with raw numbers read from a text frame's HorizontalAlignment,
        ''' which convertHAlign casts to this enum. They must stay equal to the numbers Excel
        ''' reports, and any unlisted value maps to oacHAlignOther.
        ''' </summary>
        xlHAlignCenter = -4108
        xlHAlignCenterAcrossSelection = 7
        xlHAlignDistributed = -4117
        xlHAlignFill = 5
        xlHAlignGeneral = 1
        xlHAlignJustify = -4130
        xlHAlignLeft = -4131
        xlHAlignRight = -4152
    End Enum

    ''' <summary>
    ''' Kept apart from XlHAlign because the numbers -4108, -4117 and -4130 appear in both enums
    ''' with a vertical meaning here and a horizontal one there; convertVAlign maps any unlisted
    ''' value to oacVAlignOther.
    ''' </summary>
    Enum XlVAlign
        xlVAlignBottom = -4107
        xlVAlignCenter = -4108
        xlVAlignDistributed = -4117
        xlVAlignJustify = -4130
        xlVAlignTop = -4160
    End Enum


    ''' <summary>
    ''' Read by convertUnderline, which folds the two accounting styles into plain single and double
    ''' underlines and turns any unlisted value into oacUnderlineOther.
    ''' </summary>
    Enum XlUnderlineStyle
        xlUnderlineStyleNone = -4142
        xlUnderlineStyleSingle = 2
        xlUnderlineStyleDouble = -4119
        xlUnderlineStyleSingleAccounting = 4
        xlUnderlineStyleDoubleAccounting = 5
    End Enum

    ' Bug#438 Start

    ' バージョン(invokeの違い対応)
    Private mExcelVersion As String

    ' サイズ変更率
    Private mAutoShapeWidthRatio As Double

    ''' <summary>
    ''' Both ratios are set by SetAutoShapeSizeRatio. getAutoShapeData copies them into every
    ''' AutoShapeData, and the multi-shape AllCopy case copies them into info. They stay 0 until
    ''' SetAutoShapeSizeRatio is called.
    ''' </summary>
    Private mAutoShapeHeightRatio As Double

    ''' <summary>
    ''' Total width of the sheet in points, taken from the width of all its columns.
    ''' ConvertAutoShapes sets it and CopyShapeWithDummyRect uses it to keep the widened copy box
    ''' inside the sheet; it is 0 until ConvertAutoShapes has run.
    ''' </summary>
    Private mActiveSheetWidth As Double

    ''' <summary>
    ''' Total sheet height from Rows.Height, filled and used the same way as mActiveSheetWidth.
    ''' </summary>
    Private mActiveSheetHeight As Double

    ' Bug#438 End

    ' コンストラクタ
    Public Sub New()
        ' インストールされてるバージョンを取得する
        mExcelVersion = GetVersion()

    End Sub


    ' インストールバージョンをプロパティ公開する
    Public ReadOnly Property ExcelVersion As String
        Get
            ' Assigned only in the constructor, from GetVersion; every version branch in this
            ' class compares against this string.
            Return mExcelVersion
        End Get
    End Property

    ' インストールしてるバージョンの取得
    Public Function GetAppVersion() As String Implements IFileEditor.GetAppVersion

        ' Returns the same cached string as ExcelVersion, so both reflect the version found when
        ' the editor was created.
        Return ExcelVersion
    End Function


    ''' <summary>
    ''' ワークブックを開く
    ''' </summary>
    ''' <param name="fullName">フルパス</param>
    ''' <param name="noFindToSave">供給できない機能がある場合に変換を中止する</param>
    ''' <remarks></remarks>
    Public Sub Open(ByVal fullName As String, ByVal noFindToSave As Boolean) Implements IFileEditor.Open

        ' noFindToSave is passed straight to OpenWorkbook; the sheets later looked up by
        ' ConvertAutoShapes, GetShapeMap and GetPageSetupData belong to the workbook opened here.
        OpenWorkbook(fullName, noFindToSave)


    End Sub


    ''' <summary>
    ''' All cleanup is left to ExcelBase.Dispose; this class adds only cached numbers and a version
    ''' string.
    ''' </summary>
    Public Sub Dispose() Implements IFileEditor.Dispose

        MyBase.Dispose()

    End Sub

    ''' <summary>
    ''' ワークシート名一覧
    ''' </summary>
    ''' <returns>ワークシート名配列</returns>
    ''' <remarks></remarks>
    Public Function GetRangeNames() As String() Implements IFileEditor.GetRangeNames

        ' Sheet names act as the range names that ConvertAutoShapes and GetPageSetupData later
        ' pass to mXlsWorkSheets.Item.
        Return GetSheetNames()

    End Function

    ''' <summary>
    ''' シート名的な文字列を返す
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetRangeKindName() As String Implements IFileEditor.GetRangeKindName

        ' A localized label for what a range is called for this file kind, read from the project
        ' resources.
        Return My.Resources.ExcelFileEditor_GetRangeKindName_RangeKindName

    End Function

    ''' <summary>
    ''' オートシェイプタイプからオートシェイプをコピー
    ''' </summary>
    ''' <param name="autoShapeType"></param>
    ''' <param name="width"></param>
    ''' <param name="height"></param>
    ''' <remarks></remarks>
    Public Sub CopyNewAutoShape(ByVal autoShapeType As Integer, ByVal width As Double, ByVal height As Double) Implements IFileEditor.CopyNewAutoShape

        ' Builds one shape of the given AutoShapeType, at the origin and with the requested size
        ' in points, on the first sheet of a freshly added workbook, so its Excel rendering can be
        ' pasted elsewhere.
        Dim objXlsWorkSheet As Object = Nothing
        Dim objXlsShapes As Object = Nothing
        Dim objXlsShape As Object = Nothing

        ' Copy runs before CloseWorkbook so the shape still exists when it is put on the
        ' clipboard. If any step throws, the Catch closes the added workbook and rethrows.
        Try
            ' ワークブックを追加
            AddNewWorkbook()

            'ワークシートNO1.を取得
            objXlsWorkSheet = mXlsWorkbook.Sheets(1)

            ' シェイプ集合の取得
            objXlsShapes = objXlsWorkSheet.Shapes

            'シェイプを作る 
            objXlsShape = objXlsShapes.AddShape(autoShapeType, 0, 0, width, height)

            'クリップボードにコピー
            objXlsShape.Copy()

            ' クリーンアップ
            CloseWorkbook()


        Catch
            If mXlsWorkbook IsNot Nothing Then CloseWorkbook()
            Throw
        Finally
            ' The shape, the collection and the sheet go to NAR child first, in reverse order of
            ' acquisition.
            NAR(objXlsShape)
            NAR(objXlsShapes)
            NAR(objXlsWorkSheet)
        End Try

    End Sub

    ''' <summary>
    ''' サイズ変更率のセット
    ''' </summary>
    ''' <param name="autoShapetype"></param>
    ''' <param name="widthValue"></param>
    ''' <param name="heightValue"></param>
    ''' <remarks></remarks>
    Public Sub SetAutoShapeSizeRatio(ByVal autoShapetype As Integer, ByVal widthValue As Double, ByVal heightValue As Double) Implements IFileEditor.SetAutoShapeSizeRatio
        ' The ratios are held per editor, not per shape type, so the last call applies to every
        ' shape read afterwards.
        mAutoShapeWidthRatio = widthValue
        mAutoShapeHeightRatio = heightValue
    End Sub

    ''' <summary>
    ''' Puts the shape on the clipboard through its late-bound Copy method, without the invisible
    ''' frame that CopyShapeWithDummyRect adds.
    ''' </summary>
    Public Sub CopyShape(ByRef autoShape As Object) Implements IFileEditor.CopyShape

        autoShape.Copy()
    End Sub

    ''' <summary>
    ''' 指定されたExcelシェイプをダミー矩形をつけてコピーする
    ''' </summary>
    ''' <param name="shape">ダミー矩形を追加するシェイプ</param>
    ''' <param name="shapes">shapeを格納しているワークシートのシェイプコレクション</param>
    ''' <param name="data">コピーするシェイプに関するAutoShapeData</param>
    ''' <param name="info">変換に関係する情報</param>
    ''' <remarks></remarks>
    Public Sub CopyShapeWithDummyRect(ByRef shape As Object, ByRef shapes As Object, ByVal data As AutoShapeData, ByVal info As InfoForConvert) Implements IFileEditor.CopyShapeWithDummyRect

        ' Takes the shape's bounds from data.GetBound and widens them by a 20-point margin clipped
        ' to the sheet. It lays a transparent rectangle over that box and corrects the box through
        ' a trial paste in adjustRectByDummyRect, then selects and copies. Finally it overwrites
        ' data's PinX, PinY, Width, Height and Rotation with the corrected box, so code reading
        ' data afterwards sees the frame, not the original shape.
        Dim objSelection As Object = Nothing
        Dim objControl As Object = Nothing ' Bug#281
        Dim objLine As Object

        ' Bug#407


        Dim left As Double
        Dim top As Double
        Dim right As Double
        Dim bottom As Double
        Dim height As Double
        Dim width As Double

        Dim sumLeft As Double   ' Bug#412
        Dim sumTop As Double
        Dim offset As Double

        Try


            ' オフセット計算に使用するため計測
            data.GetBound(sumLeft, sumTop, width, height)   ' Bug#412

            ' Worked example on a 1000 by 800 point sheet with bounds left 12, top 50, width 100,
            ' height 40. Left 12 is under the margin and becomes 0, and right 112 becomes 132. Top
            ' 50 becomes 30 and bottom 90 becomes 110, giving a box at 0, 30 sized 132 by 80.
            offset = 20

            left = sumLeft
            right = sumLeft + width
            top = sumTop
            bottom = sumTop + height

            ' オフセットを加算してシートの範囲を越えないように調整(ダミー矩形をコピー範囲に含める)
            If offset <= left Then
                left -= offset
            ElseIf 0 < left Then
                left = 0
            End If

            ' The right edge moves out by the margin only while it stays inside the sheet. An edge
            ' within the last 20 points snaps to the sheet width, and one already at or past it is
            ' left unchanged.
            If right < mActiveSheetWidth - offset Then
                right += offset
            ElseIf right < mActiveSheetWidth Then
                right = mActiveSheetWidth
            End If

            If offset <= top Then
                top -= offset
            ElseIf 0 < top Then
                top = 0
            End If

            ' Same rule as the right edge, against the sheet height: for a bottom of 790 on an
            ' 800-point sheet the bottom becomes 800, not 810.
            If bottom < mActiveSheetHeight - offset Then
                bottom += offset
            ElseIf bottom < mActiveSheetHeight Then
                bottom = mActiveSheetHeight
            End If

            ' sumLeft, sumTop, width and height now describe the widened box. left, right, top and
            ' bottom keep the clipped values for the negative-origin check below, because
            ' adjustRectByDummyRect changes only the ByRef sum and size variables.
            sumLeft = left
            sumTop = top
            width = right - left
            height = bottom - top

            ' The rectangle covers the widened box, not the shape's own bounds, so the copied
            ' selection spans the margin too.
            objControl = addDummyRect(shapes, sumLeft, sumTop, width, height)    ' Bug#412

            ' 位置とサイズの調整
            adjustRectByDummyRect(objControl, info, sumLeft, sumTop, width, height)

            ' addDummyRect has already hidden the fill and set the line weight to 0; the line's
            ' transparency is also set to fully transparent here.
            objLine = objControl.Line
            Try
                'ダミー線の透過率を100%にする
                objLine.Transparency = 1
            Finally
                NAR(objLine)
            End Try

            'Excelのダミーが左上（0,0）に居る場合VisioとExcelのダミーの相対位置がずれる
            'つまり描かれたシェイプに対し左上にダミーがあるときは座標をずらす事により位置合わせ
            If left < 0 Then
                ' When the original bounds started left of the sheet, the rectangle is pinned to x
                ' = 0 and given width right, the clipped right edge, instead of the width of a box
                ' with a negative origin.
                objControl.Left = 0
                objControl.Width = right
            End If
            If top < 0 Then
                objControl.Top = 0
                objControl.Height = bottom
            End If
            'ダミー選択してコピー
            objControl.Select(True)

            ' コピー元図形を解除
            shape.Select(False)

            ' コピー
            objSelection = mXlsApplication.Selection
            ' The copy is taken from mXlsApplication.Selection, not from the rectangle alone, so
            ' it holds whatever the two Select calls above leave selected.
            objSelection.Copy()

            ' The frame is an unrotated box, so rotation is cleared along with replacing the
            ' position and size.
            data.PinX = sumLeft
            data.PinY = sumTop
            data.Width = width
            data.Height = height
            data.Rotation = 0

        Finally
            NAR(objSelection)
            ' The rectangle is deleted in Finally, so it leaves the sheet even when adjusting,
            ' selecting or copying throws. A failure inside addDummyRect leaves objControl Nothing
            ' and skips the Delete.
            If Not objControl Is Nothing Then   ' Bug#281
                objControl.Delete()
            End If
            NAR(objControl) ' Bug#281
        End Try

    End Sub

    ''' <summary>
    ''' ダミー矩形を追加する
    ''' </summary>
    ''' <param name="xlsShapes">対象のシェイプコレクション</param>
    ''' <param name="left">矩形左上座標x</param>
    ''' <param name="top">矩形左上座標y</param>
    ''' <param name="width">矩形サイズ(幅)</param>
    ''' <param name="height">矩形サイズ(高さ)</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function addDummyRect(ByRef xlsShapes As Object, ByVal left As Double, ByVal top As Double, ByVal width As Double, ByVal height As Double) As Object

        ' Returns a new rectangle with its fill hidden and its line weight 0; the caller owns it
        ' and is responsible for deleting it.
        Dim objXLsLine As Object = Nothing
        Dim objControl As Object = Nothing
        Dim objFill As Object = Nothing

        objControl = xlsShapes.AddShape(MsoAutoShapeType.msoShapeRectangle, left, top, width, height)   ' Bug#412

        'ダミー線、塗りの透過率を100%にする
        objXLsLine = objControl.Line
        objFill = objControl.Fill

        Try

            With objFill
                .Visible = False
            End With

            With objXLsLine
                .Weight = 0
            End With

        Finally
            NAR(objFill)
            NAR(objXLsLine)
        End Try

        Return objControl

    End Function

    ''' <summary>
    ''' ダミー矩形を元にshape座標と大きさを補正する
    ''' </summary>
    ''' <param name="objRect"></param>
    ''' <param name="info"></param>
    ''' <param name="left"></param>
    ''' <param name="top"></param>
    ''' <param name="width"></param>
    ''' <param name="height"></param>
    ''' <remarks></remarks>
    Private Sub adjustRectByDummyRect(ByRef objRect As Object, ByVal info As InfoForConvert, ByRef left As Double, ByRef top As Double, ByRef width As Double, ByRef height As Double)

        ' Pastes the dummy rectangle into info.TempVisDoc and compares the pasted shape's outer
        ' box with the shape left last after ungrouping, then shifts and scales the sheet box by
        ' the difference. Visio pins grow upward while the sheet's Top grows downward, so the
        ' vertical shift is subtracted. Example: width 100, aWidth 2, shpWidth 2.2, shpSumLeft 0.9
        ' and aSumLeft 1.0 give left += -0.1 × 50 = -5 and width 110.
        Dim aSumLeft As Double
        Dim aSumTop As Double
        Dim aWidth As Double
        Dim aHeight As Double

        Dim shpSumLeft As Double
        Dim shpSumTop As Double
        Dim shpWidth As Double
        Dim shpHeight As Double

        ' Bug#412
        Dim roleBackPage = info.Page
        ' A new page is added, page 1 is deleted, and info.Page becomes whatever is then page 1.
        ' The caller's page is kept in roleBackPage and restored in Finally, including on the
        ' early exits below.
        info.TempVisDoc.Pages.Add()
        info.TempVisDoc.Pages(1).Delete(0)
        info.Page = info.TempVisDoc.Pages(1)
        Try
            ' Comparing the shape count before and after info.Paste detects a paste that added
            ' nothing or more than one top-level shape. In that case Exit Sub leaves left, top,
            ' width and height untouched.
            Dim objBeginShapeNum = info.Page.Shapes.Count
            objRect.Copy()
            info.Paste()
            ' ちゃんとペーストされたか？
            If info.Page.Shapes.Count <> objBeginShapeNum + 1 Then
                Exit Sub
            End If
            With info.Page.Shapes(info.Page.Shapes.Count)

                shpWidth = .Cells("Width").ResultIU
                shpHeight = .Cells("Height").ResultIU
                ' Visio pins are centers in internal units with y pointing up. Half the width is
                ' subtracted to get the left edge, and half the height is added to get the top
                ' edge.
                shpSumLeft = .Cells("PinX").ResultIU - shpWidth * 0.5
                shpSumTop = .Cells("PinY").ResultIU + shpHeight * 0.5
                ' If Ungroup throws, the Catch returns with all four ByRef values unchanged, the
                ' same as a failed paste.
                Try
                    .Ungroup()
                    With info.Page.Shapes(info.Page.Shapes.Count)
                        aWidth = .Cells("Width").ResultIU
                        aHeight = .Cells("Height").ResultIU
                        aSumLeft = .Cells("PinX").ResultIU - aWidth * 0.5
                        aSumTop = .Cells("PinY").ResultIU + aHeight * 0.5
                    End With
                Catch
                    Return
                End Try


            End With

            ' Both factors divide by the ungrouped shape's size. A zero aWidth or aHeight gives
            ' infinity or NaN in Double arithmetic rather than an exception.
            left += (shpSumLeft - aSumLeft) * (width / aWidth)
            top -= (shpSumTop - aSumTop) * (height / aHeight)
            width *= shpWidth / aWidth
            height *= shpHeight / aHeight

        Finally
            info.Page = roleBackPage
        End Try
    End Sub


    ''' <summary>
    ''' オートシェイプに関するデータを取得する
    ''' </summary>
    ''' <param name="sheetName"></param>
    ''' <param name="waitingForm"></param>
    ''' <param name="info">変換に関係する情報</param>
    ''' <returns>シェイプに関わる情報が含まれたAutoShapeDatasオブジェクト</returns>
    ''' <remarks></remarks>
    Public Function ConvertAutoShapes(ByVal sheetName As String, ByVal waitingForm As WaitingForm, ByVal info As InfoForConvert) As AutoShapeDatas Implements IFileEditor.ConvertAutoShapes

        ' Works in up to three passes over the sheet's Shapes collection. For "12.0", "14.0" and
        ' "15.0" it first records and deletes shapes that checkConvertShape rejects. It then reads
        ' every remaining convertible shape into an AutoShapeData. Unless AllCopy mode finishes
        ' the job by copying the shapes as one block, a last pass calls convertProc on each.
        ' Rejected shapes are appended at the end with NoConvert set, and Nothing is returned when
        ' the user cancels.
        Dim objXlsWorkSheet As Object = Nothing
        Dim objXlsShapes As Object = Nothing
        Dim objXlsShape As Object = Nothing

        Dim objXlsColumns As Object = Nothing
        Dim objXlsRows As Object = Nothing
        Dim count As Integer
        Dim counter As Integer
        Dim selShape As Object = Nothing
        Dim shapeName As Object = Nothing


        ' shapes keeps the order in which convertible shapes are met. The convert pass relies on
        ' this order when it takes shapes(index) in step with its own walk over the collection.
        Dim shapes As New AutoShapeDatas
        Dim shapeNotConvertList As New AutoShapeDatas
        ' shapeNameList first holds names of shapes to delete. After it is cleared, AllCopy mode
        ' reuses it for collection indexes of shapes that failed to join the selection; allCopy
        ' deletes those.
        Dim shapeNameList As New ArrayList
        Dim cnt As Integer
        Dim selectList As New ArrayList
        ' Starting at Double.MaxValue guarantees the first selected shape lowers both. They end as
        ' the smallest Left and the smallest Top among selected shapes, which may come from
        ' different shapes.
        Dim beginPosX As Double = Double.MaxValue
        Dim beginPosY As Double = Double.MaxValue
        Dim selectedAutoShape As AutoShapeData = Nothing
        ' dummyShapeIndex is the dummy shape's position in the collection; it is -1 until the
        ' search below finds it.
        Dim selectedIndex As Integer = -1
        Dim dummyShapeIndex As Integer = -1
        Dim convertLog As New ConvertLog


        Try
            ' シート名称から、ワークシートオブジェクトを取得する
            Try
                ' Item throws for an unknown name. That exception is replaced by one with a
                ' localized message containing the sheet name.
                objXlsWorkSheet = mXlsWorkSheets.Item(sheetName)
            Catch
                Throw New Exception(String.Format(My.Resources.ExcelFileEditor_GetAutoShapeDatas_ErrNotFoundSheet, sheetName))
            End Try


            ' アクティブにする
            objXlsWorkSheet.Activate()


            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' シェイプデータの取得

            ' シェイプのコレクション(ワークシート上に存在するシェイプのセット)の取得
            objXlsShapes = objXlsWorkSheet.Shapes

            ' The full column and row ranges give the sheet's total extent, stored for the
            ' clipping done in CopyShapeWithDummyRect.
            Try
                objXlsColumns = objXlsWorkSheet.Columns
                objXlsRows = objXlsWorkSheet.Rows

                mActiveSheetWidth = objXlsColumns.Width
                mActiveSheetHeight = objXlsRows.Height
            Finally
                NAR(objXlsColumns)
                NAR(objXlsRows)
            End Try


            ' Bug#438 Start
            If mExcelVersion = "12.0" Or mExcelVersion = "14.0" Or mExcelVersion = "15.0" Then
                'おそらくはExcelのシェイプ数が多い場合にズーム率が100%以外だと図形が表示されない模様
                'よって変換中は100%に固定する
                Me.setDispZoom(100)
            End If


            ' オートシェイプコレクションの数を取得
            count = objXlsShapes.Count

            ' Only these three version strings run the RemoveShapes pass; any other jumps straight
            ' to Convert. checkConvertShape also filters only for these versions, so elsewhere
            ' every shape counts as convertible.
            If mExcelVersion = "12.0" Then
                GoTo RemoveShapes
            End If

            If mExcelVersion = "14.0" Then
                GoTo RemoveShapes
            End If


            If mExcelVersion = "15.0" Then
                GoTo RemoveShapes
            End If

            GoTo Convert

' Rejected shapes are read into data first, so their NoConvert entries keep their geometry. Their
' names are collected during the index loop and the deletion happens afterwards, because deleting
' inside the loop would shift the indexes still to be visited.
RemoveShapes:
            ' 変換対象外の図形を記録する
            selShape = Nothing
            shapeName = Nothing

            For counter = 1 To count

                Try

                    'ワークシート上のシェイプコレクションから、各シェイプの情報を取り出す
                    selShape = objXlsShapes.Item(counter)

                    '図形のタイプを調査 (変換対象か否か)
                    If checkConvertShape(selShape) = False Then

                        'AutoShapeDataに取得した情報を格納
                        Dim autoShape As AutoShapeData = New AutoShapeData
                        getAutoShapeData(selShape, autoShape, info)
                        autoShape.NoConvert = True
                        shapeNotConvertList.Add(autoShape)
                        shapeNameList.Add(selShape.Name)
                    End If

                Finally
                    NAR(selShape)
                End Try

            Next

            ' 変換対象外のシェイプを削除
            For Each shapeName In shapeNameList
                Try
                    selShape = objXlsShapes.Item(CStr(shapeName))
                    selShape.Delete()
                Finally
                    NAR(selShape)
                End Try
            Next

            ' Emptied so the list can be reused for indexes in AllCopy mode.
            shapeNameList.Clear()
Convert:

            ' Read again because the RemoveShapes pass may have shrunk the collection.
            count = objXlsShapes.Count

            '進捗ダイアログの表示内容設定
            waitingForm.lblText.Text = My.Resources.ExcelFileEditor_ConvertAutoShapes_WaitForGetData
            ' Maximum is set before AllCopy adds its dummy. The dummy later skips the progress
            ' step, so the bar ends exactly at count.
            waitingForm.ProgressBar1.Maximum = count
            waitingForm.ProgressBar1.Value = 0
            ' In AllCopy mode a zero-size rectangle is added and its index becomes the first
            ' member of selectList. Every later checkSelectShape call selects the growing list
            ' including it. Its index is taken out of the list and queued for deletion before
            ' allCopy runs.
            If info.ConvertMode = InfoForConvert.eConvertMode.AllCopy Then

                Dim tmpShape As Object = Nothing

                ' ダミーシェイプ
                objXlsShape = objXlsShapes.AddShape(MsoAutoShapeType.msoShapeRectangle, 0, 0, 0, 0)
                ' count grows by one to include the new rectangle. The search starts at the end of
                ' the collection, and the main loop below also reaches the rectangle and skips it
                ' by name.
                count += 1
                For cnt = count To 1 Step -1
                    Try
                        ' Indexing the collection directly uses its default member, the same as
                        ' Item(cnt).
                        tmpShape = objXlsShapes(cnt)

                        ' "Name"プロパティ比較
                        If objXlsShape.Name = tmpShape.Name Then
                            ' 見つかったのでダミーシェイプの位置を記録する
                            dummyShapeIndex = cnt
                            Exit For
                        End If
                    Finally
                        NAR(tmpShape)
                    End Try
                Next

                Try
                    tmpShape = objXlsShapes(dummyShapeIndex)
                    ' ダミーシェイプを選択リストに追加する
                    selectList.Add(dummyShapeIndex)
                Finally
                    NAR(tmpShape)
                End Try

            End If

            ' First pass: every convertible shape is read into an AutoShapeData and added to
            ' shapes. In AllCopy mode each is also tested for joining the running selection.
            For counter = 1 To count

                ' オートシェイプコレクションからインデックス指定で
                ' オブジェクトを取得

                selShape = objXlsShapes.Item(counter)

                Try
                    ' ダミーシェイプは飛ばす
                    If Not objXlsShape Is Nothing AndAlso selShape.Name = objXlsShape.Name Then
                        Continue For
                    End If

                    '図形のタイプを調査 (変換対象か否か)
                    If checkConvertShape(selShape) Then

                        'AutoShapeDataに取得した情報を格納
                        Dim autoShape As AutoShapeData = New AutoShapeData
                        getAutoShapeData(selShape, autoShape, info)

                        '変換対象の図形であればAutoshapeリストに追加
                        shapes.Add(autoShape)

                        ' A successful selection feeds the shape's top-left corner into the
                        ' running minimum and remembers it as the last selected shape. A failure
                        ' moves its index to the delete list and sets info.ErrAllSelect.
                        If info.ConvertMode = InfoForConvert.eConvertMode.AllCopy Then

                            ' 選択範囲内のシェイプか確認する
                            If checkSelectShape(autoShape, counter, selectList, shapeNameList, objXlsShapes) Then
                                ' 選択されてる
                                ' 座標を記録する
                                If autoShape.PinX < beginPosX Then
                                    beginPosX = autoShape.PinX
                                End If


                                If autoShape.PinY < beginPosY Then
                                    beginPosY = autoShape.PinY
                                End If

                                ' 選択されているオートシェイプを記憶する(変換用)
                                selectedAutoShape = autoShape
                                ' selectedAutoShape and selectedIndex always point at the last
                                ' shape whose selection succeeded; the single-shape case below
                                ' converts that one.
                                selectedIndex = counter
                            Else
                                ' シェイプを全選択しなかった
                                info.ErrAllSelect = True
                            End If

                        End If

                    End If

                    ' DoEvents lets the waiting form process a Cancel click. Returning Nothing
                    ' still runs the Finally blocks but skips the loop that appends rejected
                    ' shapes at the end.
                    waitingForm.ProgressBar1.Value += 1
                    waitingForm.Refresh()
                    System.Windows.Forms.Application.DoEvents()
                    If waitingForm.Cancel Then
                        Return Nothing
                    End If

                Finally
                    NAR(selShape)
                End Try


            Next counter

            'ワークシート上のシェイプが全選択されている場合に,変換後のシェイプの挿入先を計算するための情報を格納
            If info.ConvertMode = InfoForConvert.eConvertMode.AllCopy Then

                ' 全選択されてない場合は全選択を解除
                If shapes.Count <= 1 Then
                    ' With at most one convertible shape read, the whole-copy approach is dropped
                    ' and the per-shape pass below runs in ToImage mode. The test counts shapes
                    ' read, not shapes that could be selected.
                    info.ConvertMode = InfoForConvert.eConvertMode.ToImage

                Else
                    ' The dummy's index leaves the selection and joins the delete list, so allCopy
                    ' removes it along with the shapes that failed to select. Remove(Object) drops
                    ' the first equal boxed Integer.
                    selectList.Remove(dummyShapeIndex)
                    shapeNameList.Add(dummyShapeIndex)
                    ' With a single selectable shape besides the dummy, that shape is converted on
                    ' its own with ToImage set only for the call. The mode is then restored to
                    ' AllCopy, so the check below returns without the convert pass.
                    If selectList.Count = 1 Then

                        ' コピー
                        Dim selectedShape As Object = Nothing
                        ' 選択されてるシェイプが一つであればただの一括変換
                        selectedShape = objXlsShapes.Item(selectedAutoShape.Name)
                        Try
                            ' 全選択を解除
                            info.ConvertMode = InfoForConvert.eConvertMode.ToImage
                            selectedAutoShape.convertProc(selectedAutoShape, Nothing, info, selectedShape, objXlsShapes)
                        Finally
                            info.ConvertMode = InfoForConvert.eConvertMode.AllCopy
                            NAR(selectedShape)
                        End Try
                    ElseIf selectList.Count > 1 Then

                        '全コピー
                        allCopy(selectList, shapeNameList, objXlsShapes)
                        ' allCopy has rebuilt selectList to every index left after its deletions,
                        ' so SelectCount is the number of shapes copied. Left, Top and the ratios
                        ' let the pasted block be placed and scaled as one.
                        info.SelectCount = selectList.Count
                        info.Left = beginPosX
                        info.Top = beginPosY
                        info.HeightRatio = mAutoShapeHeightRatio
                        info.WidthRatio = mAutoShapeWidthRatio

                    End If
                End If

            End If
            ' Any path still in AllCopy mode returns here, including one where nothing besides the
            ' dummy could be selected. Only the ToImage fallback goes on to the convert pass.
            If info.ConvertMode = InfoForConvert.eConvertMode.AllCopy Then
                Return shapes
            End If

            '進捗ダイアログの表示内容設定
            waitingForm.lblText.Text = My.Resources.ExcelFileEditor_ConvertAutoShapes_WaitForConvert
            waitingForm.ProgressBar1.Value = 0


            ' index advances only on convertible shapes, so shapes(index) matches this walk only
            ' if checkConvertShape answers exactly as in the first pass. The match is by order,
            ' not by name.
            Dim index As Integer = 0
            ' シェイプデータに対応する図形があるか確認する
            For counter = 1 To count

                ' オートシェイプコレクションからインデックス指定で
                ' オブジェクトを取得
                selShape = objXlsShapes.Item(counter)

                Try
                    ' ダミーシェイプは飛ばす
                    If Not objXlsShape Is Nothing AndAlso selShape.Name = objXlsShape.Name Then
                        Continue For
                    End If

                    '図形のタイプを調査 (変換対象か否か)
                    If checkConvertShape(selShape) Then
                        'AutoShapeDataを特定の図形に変換する
                        Dim autoShape As AutoShapeData = shapes(index)
                        index += 1
                        Try

                            ' A failure in one shape's conversion is logged on that AutoShapeData,
                            ' and the loop moves on to the next shape.
                            autoShape.convertProc(autoShape, Nothing, info, selShape, objXlsShapes)

                        Catch ex As Exception
                            convertLog = New ConvertLog
                            convertLog.Message = My.Resources.ExcelFileEditor_ConvertAutoShapes_ErrConvert
                            convertLog.Exception = ex
                            convertLog.Kind = ConvertLog.LogKings._Error
                            autoShape.ConvertLogs.Add(convertLog)
                        End Try
                    End If

                    waitingForm.ProgressBar1.Value += 1
                    waitingForm.Refresh()
                    System.Windows.Forms.Application.DoEvents()
                    If waitingForm.Cancel Then
                        Return Nothing
                    End If

                Finally
                    NAR(selShape)
                End Try

            Next counter

        Finally
            ' objXlsShape is set only in AllCopy mode, hence the Nothing check.
            If Not objXlsShape Is Nothing Then
                NAR(objXlsShape)
            End If
            NAR(objXlsShapes)
            NAR(objXlsWorkSheet)
        End Try

        ' ここまできたら変換対象外だったシェイプを追加する
        For Each obj In shapeNotConvertList
            ' Rejected shapes go at the end of the result, after all converted ones. They are no
            ' longer on the sheet, so convertProc gets Nothing for the Excel shape and collection,
            ' and any exception it throws is discarded.
            shapes.Add(CType(obj, AutoShapeData))
            Try
                Dim autoShape As AutoShapeData = CType(obj, AutoShapeData)
                autoShape.convertProc(autoShape, Nothing, info, Nothing, Nothing)
            Catch
                ' 例外を握りつぶす
            End Try
        Next


        Return shapes

    End Function
    ''' <summary>
    ''' ズーム率を設定する
    ''' </summary>
    ''' <param name="zoomValue"></param>
    ''' <remarks></remarks>
    Private Sub setDispZoom(ByVal zoomValue As Integer)
        ' Applies one zoom value to every window of the workbook, handing each window reference to
        ' NAR inside the loop.
        Dim objWindows As Object = Nothing
        Dim objWindow As Object = Nothing
        Dim windowCount As Integer

        Try
            objWindows = mXlsWorkbook.Windows
            For windowCount = 1 To objWindows.Count
                objWindow = Nothing
                Try
                    objWindow = objWindows.Item(windowCount)
                    objWindow.Zoom = zoomValue
                Finally
                    NAR(objWindow)
                End Try
            Next
        Finally
            NAR(objWindows)
        End Try

    End Sub
    ''' <summary>
    ''' 全てのシェイプを選択してコピー
    ''' </summary>
    ''' <param name="selList"></param>
    ''' <param name="delList"></param>
    ''' <param name="shapes"></param>
    ''' <remarks></remarks>
    Private Sub allCopy(ByVal selList As ArrayList, ByVal delList As ArrayList, ByVal shapes As Object)

        ' First deletes every shape at the indexes in delList with a single ShapeRange call, so no
        ' index shifts part way through. It then refills selList with every index from 1 to
        ' shapes.Count that remains, selects that range and copies the selection. selList is
        ' changed in place, which is how ConvertAutoShapes learns how many shapes were copied.
        Dim selectedShape As Object = Nothing
        Dim selectedRange As Object = Nothing
        Dim rang As Object = Nothing

        Dim selected() As Object = Nothing
        Dim counter As Integer


        If delList.Count > 0 Then
            ' Array.Resize on a Nothing array creates one of the requested length.
            ' ArrayList.CopyTo needs a destination at least as long as the list, and an Object
            ' array of indexes is what Shapes.Range takes for several shapes.
            Array.Resize(selected, delList.Count)
            delList.CopyTo(selected)
            Try
                rang = shapes.Range(selected)
                rang.Delete()
            Finally
                NAR(rang)
            End Try
        End If

        ' From here selList no longer holds the indexes that passed checkSelectShape. It holds
        ' every index left on the sheet after the deletion.
        selList.Clear()
        For counter = 1 To shapes.Count
            selList.Add(counter)
        Next

        ' If every shape was deleted, nothing is selected or copied and the clipboard is left
        ' untouched.
        If selList.Count > 0 Then
            Array.Resize(selected, selList.Count)
            selList.CopyTo(selected)
            Try
                rang = shapes.Range(selected)
                rang.Select()
                selectedRange = mXlsApplication.Selection
                selectedRange.Copy()
            Finally
                NAR(selectedRange)
                NAR(rang)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' 選択するシェイプか確認する
    ''' </summary>
    ''' <param name="data"></param>
    ''' <param name="index"></param>
    ''' <param name="aryList"></param>
    ''' <param name="delList"></param>
    ''' <param name="xlsShapes"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function checkSelectShape(ByVal data As AutoShapeData, ByVal index As Integer, ByVal aryList As ArrayList, ByVal delList As ArrayList, ByVal xlsShapes As Object) As Boolean
        ' Adds index to the trial list and selects the whole list in one call. On success the
        ' index stays. Any exception removes it again and records it in delList, so aryList keeps
        ' only indexes that were selected together. Example: with aryList holding 5 and 1, trying
        ' 2 selects 5, 1 and 2; if that throws, aryList goes back to 5 and 1 and delList gains 2.
        Dim shapes As Object = Nothing
        Dim selected() As Object = Nothing
        Dim ret As Boolean = False
        Try
            ' Array.Resize creates a fresh array sized to the list each call, because the list has
            ' just grown by one.
            aryList.Add(index)
            Array.Resize(selected, aryList.Count)
            aryList.CopyTo(selected)

            Try
                shapes = xlsShapes.Range(selected)
                shapes.Select()
                ret = True

            Catch ex As Exception
                ' Remove(index) takes the value just added. The shape's AutoShapeData was already
                ' added to shapes by the caller, so the shape is still converted data even though
                ' it will be deleted before copying.
                aryList.Remove(index)
                delList.Add(index)
            Finally
                NAR(shapes)
            End Try

        Finally
        End Try

        Return ret

    End Function

    ''' <summary>
    ''' 図形のタイプを調べる
    ''' </summary>
    ''' <param name="xlsShape"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function checkConvertShape(ByVal xlsShape As Object) As Boolean

        ' For version strings other than "12.0", "14.0" and "15.0" the Select is skipped and every
        ' shape counts as convertible. Types missing from the table below also return True.
        If mExcelVersion = "12.0" Then
            GoTo Convert
        End If
        If mExcelVersion = "14.0" Then
            GoTo Convert
        End If
        If mExcelVersion = "15.0" Then
            GoTo Convert
        End If
        GoTo Finish


Convert:
        Select Case CInt(xlsShape.Type)

            ' 図形の種類            値      説明
            ' ---------------------+--------+---------------------------------------
            ' msoFormControl        8        フォームコントロール
            ' msoLinkedOLEObject    10       リンクOLEオブジェクト
            ' msoOLEControlObject   12       OLEコントロール
            ' msoScriptAnchor       18       スクリプトアンカー
            ' msoDiagram            21       ダイヤグラム
            ' msoGroup              6        グループ(中の図形を調べる)
            ' msoEmbeddedOLEObject  7        埋め込みOLEオブジェクト(バージョン12のみ対象外)

            Case AutoShapeData.MsoShapeType.msoFormControl, AutoShapeData.MsoShapeType.msoLinkedOLEObject, _
                AutoShapeData.MsoShapeType.msoOLEControlObject, AutoShapeData.MsoShapeType.msoScriptAnchor, _
                AutoShapeData.MsoShapeType.msoDiagram

                ' 変換できない図形は変換対象から外す

                Return False

            ' A group is rejected as soon as any item is rejected, searched recursively through
            ' nested groups. Each item reference still goes to NAR on that early return because of
            ' the Finally.
            Case AutoShapeData.MsoShapeType.msoGroup
                For Each groupItem As Object In xlsShape.GroupItems
                    Try
                        If Not checkConvertShape(groupItem) Then
                            Return False
                        End If
                    Finally
                        NAR(groupItem)
                    End Try
                Next

            ' Type 7 is rejected only for "12.0"; for "14.0" and "15.0" it falls through to True.
            Case AutoShapeData.MsoShapeType.msoEmbeddedOLEObject
                If mExcelVersion = "12.0" Then
                    Return False
                End If

        End Select

Finish:
        Return True
    End Function

    ''' <summary>
    ''' オートシェイプに関するデータを取得する
    ''' </summary>
    ''' <param name="xlsShape"></param>
    ''' <param name="data"></param>
    ''' <param name="info">変換に関係する情報</param>
    ''' <remarks></remarks>
    Private Sub getAutoShapeData(ByRef xlsShape As Object, ByVal data As AutoShapeData, ByVal info As InfoForConvert)


        ' Fills data from xlsShape through late-bound property reads. PinX and PinY get Left and
        ' Top, the top-left corner in sheet points, not a center. The shape type decides which
        ' extra parts are read, and groups recurse so data.GroupItems mirrors the nesting. Any
        ' exception is logged in data.ConvertLogs and the method returns normally, keeping
        ' whatever fields were set before the failure.
        Dim objGroupItems As Object

        Dim count As Integer
        Dim counter As Integer
        Dim objShape As Object
        Dim objGroupData As AutoShapeData
        Dim convertLog As ConvertLog

        Try

            ' オートシェイプデータの記録

            data.Name = xlsShape.Name()

            ' 図形の種類を取得する.
            data.Type = CType(xlsShape.Type(), AutoShapeData.MsoShapeType)

            ' 自動図形の種類を取得する.
            data.AutoShapeType = xlsShape.AutoShapeType()

            'シート上の図形の幅と高さ
            data.Width = xlsShape.Width()                               '図形の幅
            data.Height = xlsShape.Height()                             '図形の高さ
            data.PinX = xlsShape.Left()                                 'シート上の図形の左位置
            data.PinY = xlsShape.Top()                                  'シート上の図形の上位置

            data.Rotation = xlsShape.Rotation()                         '図形の回転角度
            data.Connector = xlsShape.Connector()                     'コネクタの有無
            data.HorizontalFlip = xlsShape.HorizontalFlip()             '左右反転の有無
            data.VerticalFlip = xlsShape.VerticalFlip()                 '上下反転の有無
            data.WidthRatio = mAutoShapeWidthRatio                      '幅の変換率
            data.HeightRatio = mAutoShapeHeightRatio                    '長さの変換率


            'コネクタでない場合、コネクタのデータをセットしない
            If data.Connector = True Then
                ' Non-connectors leave ConnectorData at its default.
                data.ConnectorData = getConnectorData(xlsShape)         'コネクタの設定を取得
            End If

            'オートシェイプのデータを図形のタイプごとに設定
            Select Case data.Type
                ' Connectors of these types still get line, fill and adjustment data, but TextData
                ' stays unset for them.
                Case AutoShapeData.MsoShapeType.msoAutoShape, AutoShapeData.MsoShapeType.msoCallout, AutoShapeData.MsoShapeType.msoTextBox
                    'コネクタの場合テキストデータをセットしない
                    If data.Connector = False Then
                        data.TextData = getTextData(xlsShape, info)
                    End If
                    data.LineData = getLineData(xlsShape)
                    data.FillData = getFillData(xlsShape)
                    ' Bug#438 Start
                    If data.Type = AutoShapeData.MsoShapeType.msoCallout OrElse data.AutoShapeType >= 105 And data.AutoShapeType <= 108 Then ' Bug#385 ふきだし２～５を追加
                        ' Bug#438 End
                        data.AdjustmentsData = getAdjustmentsData(xlsShape)
                        ' The condition reads as Callout OrElse (AutoShapeType 105 to 108),
                        ' because And binds tighter than OrElse. The handles are computed from the
                        ' adjustments stored on the line above, so these two lines must stay in
                        ' this order.
                        data.CalloutControlHandles = getCalloutControlHandles(data)  ' Bug#382
                    End If
                Case AutoShapeData.MsoShapeType.msoLine, AutoShapeData.MsoShapeType.msoFreeform
                    data.LineData = getLineData(xlsShape)
                ' Groups get no line or fill data of their own. Each item is read by a recursive
                ' call into a new AutoShapeData, which handles nested groups the same way.
                Case AutoShapeData.MsoShapeType.msoGroup
                    ' Bug#407
                    objGroupItems = xlsShape.GroupItems
                    Try
                        count = objGroupItems.Count

                        For counter = 1 To count
                            objGroupData = New AutoShapeData
                            objShape = objGroupItems.Item(counter)
                            Try

                                getAutoShapeData(objShape, objGroupData, info)
                                data.GroupItems.Add(objGroupData)
                            Finally
                                NAR(objShape)
                            End Try
                        Next
                    Finally
                        NAR(objGroupItems)
                    End Try

                ' These types keep only the common fields read above.
                Case AutoShapeData.MsoShapeType.msoLinkedOLEObject, _
                    AutoShapeData.MsoShapeType.msoLinkedPicture, AutoShapeData.MsoShapeType.msoChart, AutoShapeData.MsoShapeType.msoComment, _
                    AutoShapeData.MsoShapeType.msoEmbeddedOLEObject, AutoShapeData.MsoShapeType.msoFormControl, _
                    AutoShapeData.MsoShapeType.msoOLEControlObject, AutoShapeData.MsoShapeType.msoPicture, AutoShapeData.MsoShapeType.msoPlaceFolder, _
                    AutoShapeData.MsoShapeType.msoTextEffect, AutoShapeData.MsoShapeType.msoMedia

            End Select


        Catch ex As Exception
            ' The log entry stays on data, so a shape that failed to read is still returned to the
            ' caller with its partial fields.
            convertLog = New ConvertLog
            convertLog.Message = My.Resources.ExcelFileEditor_getAutoShapeData_ErrCommon
            convertLog.Exception = ex
            convertLog.Kind = ConvertLog.LogKings._Error
            data.ConvertLogs.Add(convertLog)
        End Try
    End Sub

    ''' <summary>
    ''' テキストの設定を取得する
    ''' </summary>
    ''' <param name="xlsShape"></param>
    ''' <param name="info">変換に関係する情報</param>
    ''' <returns>テキスト内容を格納したオブジェクト</returns>
    ''' <remarks></remarks>
    Private Function getTextData(ByRef xlsShape As Object, ByVal info As InfoForConvert) As TextData

        ' Returns Nothing when the shape has no text. The shape is selected first because the
        ' characters are read from mXlsApplication.Selection, so this call changes Excel's
        ' selection. For "11.0" every character is read into its own CharactersData with font
        ' details. Other versions keep text, margins and alignment and set DoCopyText.
        Dim bHasText As Boolean
        Dim textData As TextData = Nothing
        Dim objSelection As Object = Nothing
        Dim objXlsTextFrame As Object = Nothing
        Dim objXlsCharacters As Object = Nothing
        Dim objXlsCharacter As Object
        Dim objXlsCharacterFont As Object

        Dim colors As Long()
        Dim characterData As CharactersData
        Dim fontData As FontData
        Dim count As Integer

        ' Bug#438 Start

        ' カラー配列 
        colors = Me.getWorkbookColors()
        ' Bug#438 End

        bHasText = False

        ' Select(True) replaces the current selection with this shape, which the
        ' Selection.Characters read below depends on.
        xlsShape.Select(True)

        Try

            objSelection = mXlsApplication.Selection
            'テキストフレームを取得する
            objXlsTextFrame = xlsShape.TextFrame

            'テキストを含む場合にデータを登録する
            objXlsCharacters = objSelection.Characters
            ' If Text is not a String, the block is skipped and Nothing is returned. Count is read
            ' inside its own Try; if it throws, bHasText stays False with the same result.
            If objXlsCharacters.Text.GetType Is GetType(String) Then
                ' Bug#457 Start
                Try
                    If objXlsCharacters.Count > 0 Then
                        bHasText = True
                    End If
                Catch
                End Try
                If bHasText = True Then
                    ' Bug#457 End

                    textData = New TextData
                    ' Bug#438 Start
                    If mExcelVersion = "11.0" Then
                        ' AutoMargins is read only for "11.0"; other versions leave the TextData
                        ' default.
                        textData.AutoMargins = objXlsTextFrame.AutoMargins
                    End If

                    ' 水平文字の配置
                    Try
                        ' An alignment that cannot be read or converted leaves HorizontalAlignment
                        ' at its default instead of failing the whole text read.
                        textData.HorizontalAlignment = convertHAlign(objXlsTextFrame.HorizontalAlignment)
                    Catch

                    End Try
                    ' Bug#438 End

                    '図形の下，左，右，上の余白の大きさ
                    textData.MarginBottom = objXlsTextFrame.MarginBottom
                    textData.MarginLeft = objXlsTextFrame.MarginLeft
                    textData.MarginRight = objXlsTextFrame.MarginRight
                    textData.MarginTop = objXlsTextFrame.MarginTop
                    ' 文字列の向き
                    textData.Orientation = CType(objXlsTextFrame.Orientation, TextData.MsoTextOrientation)

                    '図形の垂直の文字の配置を設定する
                    textData.VerticalAlignment = convertVAlign(objXlsTextFrame.VerticalAlignment)

                    ' Bug#438 Start
                    If mExcelVersion = "11.0" Then
                        ' バージョン11(2003)は横書き以外の場合に配置を入れ替える
                        With textData
                            ' Orientation must already be set at this point. For "11.0",
                            ' non-horizontal text has its two alignments swapped by changeHVAlign;
                            ' for other versions only Upward text is mirrored by
                            ' changeHVAlignLeft.
                            Select Case .Orientation
                                Case TextData.MsoTextOrientation.msoTextOrientationHorizontal, TextData.MsoTextOrientation.msoTextOrientationHorizontalRotatedFarEast
                                    ' 何もしない
                                Case Else
                                    changeHVAlign(textData)
                            End Select

                        End With
                    Else


                        With textData
                            Select Case .Orientation
                                Case TextData.MsoTextOrientation.msoTextOrientationUpward
                                    changeHVAlignLeft(textData)
                            End Select
                        End With
                    End If
                    ' Bug#444 End

                    '文字列
                    textData.Text = objXlsCharacters.Text

                    ' Bug#438 Start

                    If mExcelVersion = "11.0" Then
                        ' Each character is fetched as Characters(count, 1), a one-character
                        ' range. A text of n characters yields n entries, for example BeginPos 3
                        ' and EndPos 4 for the third character.
                        For count = 1 To objXlsCharacters.Count

                            objXlsCharacter = objSelection.Characters(count, 1)

                            ' 文字のフォント
                            objXlsCharacterFont = objXlsCharacter.Font

                            ' 文字データを格納する.
                            characterData = New CharactersData()
                            fontData = New FontData()
                            characterData.BeginPos = count
                            characterData.EndPos = count + 1
                            characterData.FontData = fontData

                            'フォント: 太字にするか?
                            fontData.Bold = objXlsCharacterFont.Bold
                            '色
                            If mExcelVersion = "11.0" Then
                                ' The font's ColorIndex is used as an index into the array from
                                ' getWorkbookColors; the entry at that index becomes the stored
                                ' color. Automatic and none are no palette index, so Color is kept.
                                Dim colorIndex As Integer = CType(objXlsCharacterFont.ColorIndex, Integer)
                                If colorIndex > 0 AndAlso colorIndex < colors.Length Then
                                    fontData.Color = colors(colorIndex)
                                Else
                                    fontData.Color = CLng(objXlsCharacterFont.Color)
                                End If
                            Else
                                fontData.Color = CLng(objXlsCharacterFont.Color)
                            End If
                            'フォント: 斜体にするか?
                            fontData.Italic = objXlsCharacterFont.Italic
                            'フォント名 
                            fontData.Name = objXlsCharacterFont.Name
                            ' The far-east font name is not read separately; it copies the Latin
                            ' name.
                            fontData.NameFarEast = fontData.Name
                            'フォントサイズ 
                            fontData.Size = objXlsCharacterFont.Size
                            '取り消し線
                            fontData.Strikethrough = objXlsCharacterFont.Strikethrough
                            '下付き文字
                            If Not TypeOf (objXlsCharacterFont.SubScript) Is DBNull Then
                                ' Subscript and Superscript are skipped when they come back as
                                ' DBNull, which leaves the FontData defaults in place.
                                fontData.Subscript = objXlsCharacterFont.Subscript
                            End If
                            '上付き文字
                            If Not TypeOf (objXlsCharacterFont.Superscript) Is DBNull Then
                                fontData.Superscript = objXlsCharacterFont.Superscript
                            End If
                            '下線
                            If mExcelVersion = "11.0" Then
                                ' Underline is tested against False only, so any other value,
                                ' whatever its style, is stored as a single line.
                                If objXlsCharacterFont.Underline = False Then
                                    fontData.Underline = FontData.oacTextUnderline.oacNoUnderline
                                Else
                                    fontData.Underline = FontData.oacTextUnderline.oacUnderlineSingleLine
                                End If
                            Else


                                fontData.Underline = convertUnderline(objXlsCharacterFont.Underline)
                            End If

                            'フォント情報を持つ文字列を配列に追加する.
                            textData.Characters.Add(characterData)
                            ' Each pass fetches new Character and Font objects, so both go to NAR
                            ' inside the loop rather than in the Finally.
                            NAR(objXlsCharacterFont)
                            NAR(objXlsCharacter)
                        Next
                    Else
                        ' Marks text that is not split into characters here; CopyText is the
                        ' member that puts such text on the clipboard.
                        textData.DoCopyText = True
                    End If
                End If
            End If
        Finally
            NAR(objXlsCharacters)
            NAR(objXlsTextFrame)
            NAR(objSelection)
        End Try

        Return textData
    End Function
    ''' <summary>
    ''' エクセルのテキストをクリップボードにコピー
    ''' </summary>
    ''' <param name="objShapes"></param>
    ''' <param name="shape"></param>
    ''' <param name="data"></param>
    ''' <remarks></remarks>
    Public Sub CopyText(ByRef objShapes As Object, ByRef shape As Object, ByVal data As AutoShapeData) Implements IFileEditor.CopyText
        ' Looks the shape up again by data.Name and, for "12.0", "14.0" and "15.0", copies its
        ' TextFrame2 text range to the clipboard; other versions do nothing.
        Dim objShape As Object = Nothing
        Dim objTextFrame2 As Object = Nothing
        Dim objTextRange As Object = Nothing

        Try
            ' Lookup is by name, so data.Name must still match a shape in objShapes; a missing
            ' name makes Range throw before any version check.
            objShape = objShapes.Range(data.Name)

            If mExcelVersion = "12.0" Then
                GoTo Convert
            End If
            If mExcelVersion = "14.0" Then
                GoTo Convert
            End If
            If mExcelVersion = "15.0" Then
                GoTo Convert
            End If
            GoTo Finish


Convert:               ' Bug#438
            ' GoTo Finish jumps to the end of the Try block, so the Finally still runs on both
            ' paths.
            objTextFrame2 = objShape.TextFrame2
            objTextRange = objTextFrame2.TextRange
            objTextRange.Copy()
Finish:
        Finally
            NAR(objTextFrame2)
            NAR(objTextRange)
            NAR(objShape)
        End Try
    End Sub
    ''' <summary>
    ''' 枠線に関する情報を取得する
    ''' </summary>
    ''' <param name="xlsShape"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function getLineData(ByRef xlsShape As Object) As LineData

        '枠線のデータ
        Dim lineData As LineData = New LineData

        ' Snapshots the shape's line into a new LineData. The line and its ForeColor are separate
        ' COM objects, and both go to NAR in Finally.
        Dim objXlsLine As Object = Nothing
        Dim objXlsForeColor As Object = Nothing

        Try

            With lineData
                objXlsLine = xlsShape.Line
                objXlsForeColor = objXlsLine.ForeColor
                .BeginArrowheadLength = objXlsLine.BeginArrowheadLength            '始点の矢じりの長さ
                .BeginArrowheadStyle = objXlsLine.BeginArrowheadStyle              '始点の矢じりのスタイル
                .BeginArrowheadWidth = objXlsLine.BeginArrowheadWidth              '始点の矢じりの幅
                .EndArrowheadLength = objXlsLine.EndArrowheadLength                '終点の矢じりの長さ
                .EndArrowheadStyle = objXlsLine.EndArrowheadStyle                  '終点の矢じりのスタイル
                .EndArrowheadWidth = objXlsLine.EndArrowheadWidth                  '終点の矢じりの幅
                .DashStyle = objXlsLine.DashStyle                                  '点線のスタイル
                ' The RGB value is stored as a number, so a color tied to a theme or scheme
                ' arrives here already resolved.
                .ForeColorRGB = objXlsForeColor.RGB                                '枠線の前景色
                .Pattern = objXlsLine.Pattern                                      '枠線のパターン
                .Style = objXlsLine.Style                                          '枠線のスタイル
                .Transparency = objXlsLine.Transparency                            '枠線の透過率
                .Visible = objXlsLine.Visible                                      '枠線の表示の有無
                .Weight = objXlsLine.Weight                                        '枠線の幅
            End With

        Finally
            NAR(objXlsForeColor)
            NAR(objXlsLine)
        End Try

        Return lineData
    End Function

    ''' <summary>
    ''' 塗り潰しに関する情報を取得する
    ''' </summary>
    ''' <param name="xlsShape"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function getFillData(ByRef xlsShape As Object) As FillData

        'オートシェイプの塗りつぶしに関するデータ
        Dim fillData As FillData = New FillData

        ' Snapshots the fill into a new FillData, keeping only the foreground color, transparency,
        ' fill type and visibility.
        Dim objXlsFill As Object = Nothing
        Dim objXlsForeColor As Object = Nothing
        Try

            With fillData
                objXlsFill = xlsShape.Fill
                objXlsForeColor = objXlsFill.ForeColor

                ' Only ForeColor is read; the fill's back color is not captured.
                .ForeColorRGB = objXlsForeColor.RGB                                       'オートシェイプの塗りつぶしの前景色
                .Transparency = objXlsFill.Transparency                             'オートシェイプの塗りつぶしの透過率
                .Type = objXlsFill.Type                                                   'オートシェイプの塗りつぶしの種類
                .Visible = objXlsFill.Visible                                       'オートシェイプの塗りつぶしの表示の有無
            End With
        Finally
            NAR(objXlsForeColor)
            NAR(objXlsFill)
        End Try

        Return fillData
    End Function

    ''' <summary>
    ''' コネクタに関する情報を取得する
    ''' </summary>
    ''' <param name="xlsShape"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function getConnectorData(ByRef xlsShape As Object) As ConnectorData

        'コネクタに関するデータ
        Dim data As ConnectorData = New ConnectorData

        ' Connected shapes are recorded by name, not by reference, and only when that end is
        ' connected. An unconnected end leaves its name at the default.
        Dim objConnectorFormat As Object = Nothing
        Dim objBeginConnectedShape As Object = Nothing
        Dim objEndConnectedShape As Object = Nothing

        Try
            objConnectorFormat = xlsShape.ConnectorFormat

            With data
                ' Each connected-shape object is read only inside its If, so the Finally may hand
                ' NAR a variable that is still Nothing.
                .BeginConnected = objConnectorFormat.BeginConnected
                If .BeginConnected Then
                    ' Bug#407
                    objBeginConnectedShape = objConnectorFormat.BeginConnectedShape
                    .BeginConnectedShapeName = objBeginConnectedShape.Name
                End If

                .EndConnected = objConnectorFormat.EndConnected
                If .EndConnected Then
                    ' Bug#407
                    objEndConnectedShape = objConnectorFormat.EndConnectedShape
                    .EndConnectedShapeName = objEndConnectedShape.Name
                End If

                .Type = objConnectorFormat.Type 'コネクタの種類 
            End With
        Finally
            '--- Clean Up ---
            NAR(objBeginConnectedShape)
            NAR(objEndConnectedShape)
            NAR(objConnectorFormat)
        End Try


        Return data
    End Function


    ''' <summary>
    ''' 図形の調節可能な属性に関する取得
    ''' </summary>
    ''' <param name="xlsShape">取得対象のシェイプ(ActiveX)</param>
    ''' <returns>位置調整データ</returns>
    ''' <remarks></remarks>
    Private Function getAdjustmentsData(ByVal xlsShape As Object) As AdjustmentsData

        ' Reads adjustment values 1 to 8 until one throws; values past the eighth are never read.
        Dim adjustData As New AdjustmentsData

        Dim objXLSAdjesments As Object = Nothing
        Dim count As Integer

        Try
            objXLSAdjesments = xlsShape.Adjustments

            For count = 1 To 8
                Try
                    adjustData.Item(count) = objXLSAdjesments.Item(count)
                Catch
                    ' 調節可能ハンドル数を超えた場合は
                    ' 例外を握りつぶしてループを抜ける
                    Exit For
                End Try

            Next
            ' Count is count - 1 on both exits. With three adjustments, Item(4) throws when count
            ' is 4, giving 3. With eight, the loop ends with count at 9, giving 8.
            adjustData.Count = count - 1


        Finally
            NAR(objXLSAdjesments)
        End Try

        Return adjustData
    End Function

    ''' <summary>
    ''' 吹き出しの調節ハンドルの座標を計算する
    ''' </summary>
    ''' <param name="data"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function getCalloutControlHandles(ByVal data As AutoShapeData) As CalloutControlHandles

        ' Turns AdjustmentsData into X/Y pairs, one CalloutControlHandle per pair. Fewer than two
        ' values, or an odd count other than the three treated as two, yields an empty collection.
        Dim [handles] As New CalloutControlHandles
        Dim handle As CalloutControlHandle
        Dim handleIndex As Integer
        Dim count As Integer

        If mExcelVersion = "11.0" Then

            ' バージョン11では調整値は接続点が実際の座標に加算されたものが使われる
            ' Bug#382
            If data.AdjustmentsData.Count >= 2 AndAlso data.AdjustmentsData.Count Mod 2 = 0 Then
                ' For "11.0", pairs are taken from the end. With Count 4, count 4 gives X =
                ' Item(3) and Y = Item(4), then count 2 gives X = Item(1) and Y = Item(2), so the
                ' last pair is added first.
                For count = data.AdjustmentsData.Count To 1 Step -2
                    handle = New CalloutControlHandle
                    handle.X = data.AdjustmentsData.Item(count - 1)
                    handle.Y = data.AdjustmentsData.Item(count)

                    [handles].Add(handle)
                Next
            End If
        Else
            ' Bug#438 Start

            Dim adjustCount As Integer = 0
            ' 調整値が３個取得される場合は２個として扱う(原因不明)
            If data.AdjustmentsData.Count = 3 Then
                ' With three values only items 1 and 2 form a handle; the third is ignored.
                adjustCount = 2
            Else
                adjustCount = data.AdjustmentsData.Count
            End If

            ' Bug#438 End

            If adjustCount >= 2 AndAlso adjustCount Mod 2 = 0 Then
                ' Callout-type shapes swap each pair. With four values the handles are (Item(2),
                ' Item(1)) and (Item(4), Item(3)), in forward order.
                If data.Type = AutoShapeData.MsoShapeType.msoCallout Then

                    ' バージョン11と座標の持ち方が異なる
                    ' 調整ハンドルのインデックスが逆順
                    ' かつ　調整ハンドルの座標に接続点の座標が加算されない
                    For handleIndex = 1 To adjustCount - 1 Step 2
                        handle = New CalloutControlHandle
                        handle.X = data.AdjustmentsData.Item(handleIndex + 1)
                        handle.Y = data.AdjustmentsData.Item(handleIndex)

                        [handles].Add(handle)
                    Next

                    ' Bug#407
                Else
                    ' 他のシェイプは接続点と調整ハンドルの座標補正が必要
                    For handleIndex = 1 To adjustCount - 1 Step 2
                        ' Other shapes keep the pair order and add 0.5 to both values. For
                        ' example, adjustments 0.25 and -0.5 give X 0.75 and Y 0.
                        handle = New CalloutControlHandle
                        handle.X = data.AdjustmentsData.Item(handleIndex) + 0.5
                        handle.Y = data.AdjustmentsData.Item(handleIndex + 1) + 0.5

                        [handles].Add(handle)
                    Next

                End If

            End If
        End If

        Return [handles]
    End Function

    ''' <summary>
    ''' カラーパレットを取得する
    ''' </summary>
    ''' <returns>カラー配列</returns>
    ''' <remarks></remarks>
    Private Function getWorkbookColors() As Long()

        'カラーパレット
        Dim colors() As Long
        ' Copies the workbook palette into a Long array indexed like the palette, so getTextData
        ' can look a font's color value up directly.
        Dim objXlsColors As Object
        Dim index As Integer

        objXlsColors = mXlsWorkbook.Colors

        ' The palette is 1-based, so ReDim takes its upper bound and the loop fills indexes 1
        ' through that bound from the same palette indexes.
        ReDim colors(UBound(objXlsColors))

        For index = 1 To colors.Length - 1
            colors(index) = objXlsColors(index)
        Next

        Return colors
    End Function

    ''' <summary>
    ''' ShapeMapを作成する.
    ''' </summary>
    ''' <param name="app">Visioアプリケーション</param>
    ''' <returns>作成したShapeMap</returns>
    ''' <remarks></remarks>
    Public Function GetShapeMap(ByVal app As Microsoft.Office.Interop.Visio.Application) As ShapeMap

        ' Builds the shape mapping from the third worksheet of the open workbook. Each row from 17
        ' to 141 becomes one ShapeMapItem. Rows that name a stencil file also get the master's
        ' universal name from Visio. The map is built with "11.0" strings whatever ExcelVersion
        ' holds, saved by SaveToXmlFile and returned.
        Dim shapeMap As ShapeMap
        shapeMap = New ShapeMap("11.0", ConvertRange.eFileKind.ExcelFile, "11.0")

        '--- 対応表を取得する.
        Dim objXlsSheet As Object
        objXlsSheet = mXlsWorkSheets(3)

        Dim rowCount As Integer
        For rowCount = 17 To 141


            Dim shapeItem As ShapeMapItem = New ShapeMapItem
            ' Columns 1 and 2 go through getNumberInBlacket. A cell without a parenthesized
            ' integer throws, which ends the whole build before anything is saved.
            shapeItem.Type = getNumberInBlacket(CStr(GetCellValue(objXlsSheet, rowCount, 1)))
            shapeItem.AutoShapeType = getNumberInBlacket(CStr(GetCellValue(objXlsSheet, rowCount, 2)))
            ' Bug#453 Start
            'コピー候補
            shapeItem.Name = CStr(GetCellValue(objXlsSheet, rowCount, 4))
            ' Bug#453 End
            shapeItem.StencilFileName = CStr(GetCellValue(objXlsSheet, rowCount, 5))
            shapeItem.StencilTitle = CStr(GetCellValue(objXlsSheet, rowCount, 6))
            shapeItem.ShapeName = CStr(GetCellValue(objXlsSheet, rowCount, 7))

            ' The stencil is opened as a hidden copy through the active page's application, so
            ' Visio must have an active page. Any failure to open it or to find a master named
            ' ShapeName is swallowed, leaving ShapeNameU unset while the row is still added.
            If shapeItem.StencilFileName <> "" Then
                Dim stencils As Hashtable = New Hashtable
                Dim page As Page = app.ActivePage
                Dim the_document As Microsoft.Office.Interop.Visio.Document
                Dim the_master As Microsoft.Office.Interop.Visio.Master
                Try

                    ' Hashtable.Item returns Nothing for a missing key, which is what leads to the
                    ' OpenEx call.
                    the_document = stencils.Item(shapeItem.StencilFileName)
                    If the_document Is Nothing Then
                        the_document = page.Application.Documents.OpenEx(shapeItem.StencilFileName, _
                                                                    VisOpenSaveArgs.visOpenCopy + _
                                                                    VisOpenSaveArgs.visOpenHidden)
                        stencils.Add(shapeItem.StencilFileName, the_document)
                    End If

                    the_master = the_document.Masters.Item(shapeItem.ShapeName)

                    shapeItem.ShapeNameU = the_master.NameU

                Catch ex As Exception
                End Try
            End If

            ' Every row is added, including rows with empty stencil columns and rows whose master
            ' lookup failed.
            shapeMap.Add(shapeItem)
        Next


        '--- 対応表を保存する.
        shapeMap.SaveToXmlFile()


        Return shapeMap
    End Function

    ''' <summary>
    ''' Returns the integer between the first "(" and the first ")" of s. For "abc(12)", start is 3
    ''' and last is 6, so Substring(4, 2) gives "12" and the result is 12. A missing ")" or
    ''' non-numeric text between the brackets throws.
    ''' </summary>
    Private Function getNumberInBlacket(ByVal s As String) As Integer
        Dim start As Integer
        Dim last As Integer
        start = s.IndexOf("(")
        last = s.IndexOf(")")
        Return CType(s.Substring(start + 1, last - start - 1), Integer)
    End Function

    ''' <summary>
    ''' 水平位置設定のテキストデータ内容を変換する
    ''' </summary>
    ''' <param name="hAlign"></param>
    ''' <returns>水平位置設定のテキストデータ内容</returns>
    ''' <remarks></remarks>
    Private Function convertHAlign(ByVal hAlign As XlHAlign) As TextData.oacHAlign

        ' One-to-one mapping onto TextData's own enum; an unknown number becomes oacHAlignOther
        ' rather than throwing.
        Select Case hAlign            ' 水平位置の設定で選択する
            Case XlHAlign.xlHAlignCenter       ' センタリング
                Return TextData.oacHAlign.oacHAlignCenter

            Case XlHAlign.xlHAlignCenterAcrossSelection      ' 選択範囲内で中央
                Return TextData.oacHAlign.oacHAlignCenterAcrossSelection

            Case XlHAlign.xlHAlignDistributed        ' 均等割り付け
                Return TextData.oacHAlign.oacHAlignDistributed

            Case XlHAlign.xlHAlignFill         ' 繰り返し
                Return TextData.oacHAlign.oacHAlignFill

            Case XlHAlign.xlHAlignGeneral       ' 標準
                Return TextData.oacHAlign.oacHAlignGeneral

            Case XlHAlign.xlHAlignJustify        ' 両端揃え
                Return TextData.oacHAlign.oacHAlignJustify

            Case XlHAlign.xlHAlignLeft              ' 左詰め
                Return TextData.oacHAlign.oacHAlignLeft

            Case XlHAlign.xlHAlignRight       ' 右詰め
                Return TextData.oacHAlign.oacHAlignRight

            Case Else
                Return TextData.oacHAlign.oacHAlignOther

        End Select
    End Function

    ''' <summary>
    ''' 垂直位置設定のテキストデータ内容を変換する
    ''' </summary>
    ''' <param name="vAlign"></param>
    ''' <returns>垂直位置の設定</returns>
    ''' <remarks></remarks>
    Private Function convertVAlign(ByVal vAlign As XlVAlign) As TextData.oacVAlign

        ' Same scheme as convertHAlign for the vertical axis, with oacVAlignOther for any unlisted
        ' number.
        Select Case vAlign
            Case XlVAlign.xlVAlignBottom       ' 下詰め
                Return TextData.oacVAlign.oacVAlignBottom

            Case XlVAlign.xlVAlignCenter                 ' センタリング
                Return TextData.oacVAlign.oacVAlignCenter

            Case XlVAlign.xlVAlignDistributed  ' 均等割り付け
                Return TextData.oacVAlign.oacVAlignDistributed

            Case XlVAlign.xlVAlignJustify       ' 両端揃え
                Return TextData.oacVAlign.oacVAlignJustify

            Case XlVAlign.xlVAlignTop       ' 上詰め
                Return TextData.oacVAlign.oacVAlignTop

            Case Else
                Return TextData.oacVAlign.oacVAlignOther       ' その他

        End Select
    End Function

    ''' <summary>
    ''' 垂直，水平位置設定の組み合わせを対角線的に入れ替える
    ''' </summary>
    ''' <param name="textData">垂直，水平方法の設定を入れ替えたいTextDataオブジェクト</param>
    ''' <remarks></remarks>
    Private Sub changeHVAlign(ByVal textData As TextData)

        ' Turns the alignment pair for vertical text: the old horizontal value picks the new
        ' vertical one and the old vertical value picks the new horizontal one. Left pairs with
        ' Bottom and Right with Top, while center, distributed and justify are kept. vAlign is
        ' saved first because the first Select overwrites VerticalAlignment. Example: horizontal
        ' Left with vertical Top becomes vertical Bottom with horizontal Left.
        Dim vAlign As TextData.oacVAlign = textData.VerticalAlignment

        Select Case textData.HorizontalAlignment
            Case TextData.oacHAlign.oacHAlignCenter
                textData.VerticalAlignment = TextData.oacVAlign.oacVAlignCenter
            Case TextData.oacHAlign.oacHAlignDistributed
                textData.VerticalAlignment = TextData.oacVAlign.oacVAlignDistributed
            Case TextData.oacHAlign.oacHAlignJustify
                textData.VerticalAlignment = TextData.oacVAlign.oacVAlignJustify
            Case TextData.oacHAlign.oacHAlignLeft
                textData.VerticalAlignment = TextData.oacVAlign.oacVAlignBottom
            Case TextData.oacHAlign.oacHAlignRight
                textData.VerticalAlignment = TextData.oacVAlign.oacVAlignTop
            Case Else
                textData.VerticalAlignment = TextData.oacVAlign.oacVAlignOther


        End Select

        Select Case vAlign
            Case TextData.oacVAlign.oacVAlignBottom
                textData.HorizontalAlignment = TextData.oacHAlign.oacHAlignRight
            Case TextData.oacVAlign.oacVAlignCenter
                textData.HorizontalAlignment = TextData.oacHAlign.oacHAlignCenter
            Case TextData.oacVAlign.oacVAlignDistributed
                textData.HorizontalAlignment = TextData.oacHAlign.oacHAlignDistributed
            Case TextData.oacVAlign.oacVAlignJustify
                textData.HorizontalAlignment = TextData.oacHAlign.oacHAlignJustify
            Case TextData.oacVAlign.oacVAlignTop
                textData.HorizontalAlignment = TextData.oacHAlign.oacHAlignLeft
            Case Else
                textData.HorizontalAlignment = TextData.oacHAlign.oacHAlignOther

        End Select

    End Sub


    ''' <summary>
    ''' 垂直，水平位置設定を左回転に合わせる
    ''' </summary>
    ''' <param name="textData">垂直，水平方法の設定を入れ替えたいTextDataオブジェクト</param>
    ''' <remarks></remarks>
    Private Sub changeHVAlignLeft(ByVal textData As TextData)

        ' Mirrors both axes: Top and Bottom swap, Left and Right swap, and all other values stay.
        ' Each axis is read and written on its own, so unlike changeHVAlign nothing needs saving
        ' first.
        Select Case textData.VerticalAlignment
            Case TextData.oacVAlign.oacVAlignBottom
                textData.VerticalAlignment = TextData.oacVAlign.oacVAlignTop

            Case TextData.oacVAlign.oacVAlignTop
                textData.VerticalAlignment = TextData.oacVAlign.oacVAlignBottom

        End Select

        Select Case textData.HorizontalAlignment
            Case TextData.oacHAlign.oacHAlignLeft
                textData.HorizontalAlignment = TextData.oacHAlign.oacHAlignRight
            Case TextData.oacHAlign.oacHAlignRight
                textData.HorizontalAlignment = TextData.oacHAlign.oacHAlignLeft
        End Select

    End Sub


    ''' <summary>
    ''' 下線の設定を変換する
    ''' </summary>
    ''' <param name="underLine"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function convertUnderline(ByVal underLine As XlUnderlineStyle) As FontData.oacTextUnderline

        ' Accounting underlines collapse onto plain single and double lines, because the target
        ' enum has no accounting styles.
        Select Case underLine
            Case XlUnderlineStyle.xlUnderlineStyleDouble
                Return FontData.oacTextUnderline.oacUnderlineDoubleLine

            Case XlUnderlineStyle.xlUnderlineStyleDoubleAccounting
                Return FontData.oacTextUnderline.oacUnderlineDoubleLine

            Case XlUnderlineStyle.xlUnderlineStyleNone
                Return FontData.oacTextUnderline.oacNoUnderline

            Case XlUnderlineStyle.xlUnderlineStyleSingle
                Return FontData.oacTextUnderline.oacUnderlineSingleLine

            Case XlUnderlineStyle.xlUnderlineStyleSingleAccounting
                Return FontData.oacTextUnderline.oacUnderlineSingleLine

            Case Else
                Return FontData.oacTextUnderline.oacUnderlineOther

        End Select

    End Function

    ''' <summary>
    ''' Copies the named sheet's page setup values into a new ExcelPageSetupData, as Excel returns
    ''' them and without unit conversion. An unknown sheet name is rethrown with a localized
    ''' message, as in ConvertAutoShapes.
    ''' </summary>
    Public Function GetPageSetupData(ByVal rangeName As String) As IPageSetupData Implements IFileEditor.GetPageSetupData

        Dim setupData As New ExcelPageSetupData
        Dim objXlsPageSetup As Object = Nothing
        Dim objXlsWorkSheet As Object = Nothing

        Try

            ' シート名称から、ワークシートオブジェクトを取得する
            Try
                objXlsWorkSheet = mXlsWorkSheets.Item(rangeName)
            Catch
                Throw New Exception(String.Format(My.Resources.ExcelFileEditor_GetPageSetupData_ErrNotFoundSheet, rangeName))
            End Try

            objXlsPageSetup = objXlsWorkSheet.PageSetup

            'ワークシートの固有設定の取得
            setupData.BottomMargin = objXlsPageSetup.BottomMargin    '余白(下)
            setupData.FitToPagesTall = objXlsPageSetup.FitToPagesTall      '印刷先頁数指定(高さ)
            setupData.FitToPagesWide = objXlsPageSetup.FitToPagesWide      '印刷先頁数指定(幅)

            setupData.LeftMargin = objXlsPageSetup.LeftMargin       '余白(左)
            setupData.Orientation = objXlsPageSetup.Orientation     '印刷方向
            setupData.PaperSize = objXlsPageSetup.PaperSize       '所定の用紙サイズ
            setupData.RightMargin = objXlsPageSetup.RightMargin      '余白(右)
            setupData.TopMargin = objXlsPageSetup.TopMargin       '余白(上)
            setupData.Zoom = objXlsPageSetup.Zoom           '拡大率
        Finally
            NAR(objXlsPageSetup)
            NAR(objXlsWorkSheet)
        End Try

        Return setupData


    End Function

End Class
