Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Partial Class WordFileEditor
    Inherits WordBase
    Implements IFileEditor

    ''' <summary>
    ''' Word returns this value from a font property when the characters of a range disagree on it.
    ''' getCharacterData compares Bold, Italic and the other flags against it, and in that case
    ''' leaves the FontData default in place.
    ''' </summary>
    Public Const WdUndefined As Integer = 9999999

#Region "列挙体の宣言"
    '' オートシェイプの水平書式オプション
    Public Enum msoHorizontalAnchor As Integer
        ''' <summary>
        ''' These values are the anchor numbers that convertHAlign expects; any other integer cast
        ''' to this enum still converts, falling to oacHAlignOther.
        ''' </summary>
        msoAnchorCenter = 2
        msoAnchorNone = 1
        msoHorizontalAnchorMixed = -2
    End Enum

    '' オートシェイプの垂直書式オプション
    Public Enum msoVerticalAnchor As Integer
        ''' <summary>
        ''' convertVAlign maps each of these six anchors to its own TextData value; any other
        ''' integer falls to oacVAlignOther.
        ''' </summary>
        msoAnchorBottom = 4
        msoAnchorBottomBaseLine = 5
        msoAnchorMiddle = 3
        msoAnchorTop = 1
        msoAnchorTopBaseline = 2
        msoVerticalAnchorMixed = -2
    End Enum
    ''' <summary>
    ''' QueryColour takes the kind of a Word colour from its highest byte. Any byte from ThemeLow
    ''' through ThemeHigh is a theme colour, and its low four bits give the wdThemeColorIndex.
    ''' </summary>
    Private Enum ColourType As Integer
        ColourTypeRGB = &H0         ' 通常のRGB
        ColourTypeAutomatic = &HFF  ' 自動色
        ColourTypeSystem = &H80     ' システムカラー (色番号がBARF)
        ColourTypeThemeLow = &HD0   ' テーマカラー開始部分
        ColourTypeThemeHigh = &HDF  ' テーマカラー最終部分
        ' この他の色型は発見次第順次追加
    End Enum

    ''' <summary>
    ''' These are indexes into the document theme's ThemeColorScheme.Colors. A wdThemeColorIndex
    ''' reaches them through convertWdThemeColorToMsoThemeColor.
    ''' </summary>
    Public Enum MsoThemeColorSchemeIndex As Integer
        msoThemeDark1 = 1
        msoThemeLight1 = 2
        msoThemeDark2 = 3
        msoThemeLight2 = 4
        msoThemeAccent1 = 5
        msoThemeAccent2 = 6
        msoThemeAccent3 = 7
        msoThemeAccent4 = 8
        msoThemeAccent5 = 9
        msoThemeAccent6 = 10
        msoThemeHyperlink = 11
        msoThemeFollowedHyperlink = 12
        ' その他の項目はMSDNヘルプ「MsoColorScheme」で確認
    End Enum
    '' 段落のテキストの配置方法を表す定数を定義する列挙体
    Public Enum wdParagraphAlignment As Integer
        ''' <summary>
        ''' convertParaAlignToHAlign compares these values with Word paragraph alignments. The three
        ''' English justify variants and the Thai one have no case there and fall to oacHAlignOther.
        ''' </summary>
        wdAlignParagraphCenter = 1          '中央揃え
        wdAlignParagraphDistribute = 4      '均等割り付け
        wdAlignParagraphJustify = 3         '両端揃え
        wdAlignParagraphJustifyHi = 7       '両端揃え (English)
        wdAlignParagraphJustifyLow = 8      '両端揃え (English)
        wdAlignParagraphJustifyMed = 5      '両端揃え (English)
        wdAlignParagraphLeft = 0            '左揃え
        wdAlignParagraphRight = 2           '右揃え
        wdAlignParagraphThaiJustify = 9     '両端揃え (タイ語)
    End Enum
#End Region

#Region "列挙体変換"
    '' 水平位置の変換
    Private Function convertHAlign(ByVal hAlign As msoHorizontalAnchor) As TextData.oacHAlign
        ' Anchor values without a case of their own fall to oacHAlignOther instead of raising an
        ' error, so every input yields a result.
        Select Case hAlign
            Case msoHorizontalAnchor.msoAnchorCenter
                convertHAlign = TextData.oacHAlign.oacHAlignCenter
            Case msoHorizontalAnchor.msoAnchorNone
                convertHAlign = TextData.oacHAlign.oacHAlignNone
            Case msoHorizontalAnchor.msoHorizontalAnchorMixed
                convertHAlign = TextData.oacHAlign.oacHAlignMixed
            Case Else
                convertHAlign = TextData.oacHAlign.oacHAlignOther
        End Select
    End Function

    '' 垂直位置の変換
    Private Function convertVAlign(ByVal vAlign As msoVerticalAnchor) As TextData.oacVAlign
        ' Each named anchor maps one-to-one, including the two baseline anchors; every unlisted
        ' integer gives oacVAlignOther.
        Select Case vAlign
            Case msoVerticalAnchor.msoAnchorBottom
                convertVAlign = TextData.oacVAlign.oacVAlignBottom
            Case msoVerticalAnchor.msoAnchorMiddle
                convertVAlign = TextData.oacVAlign.oacVAlignCenter
            Case msoVerticalAnchor.msoAnchorTop
                convertVAlign = TextData.oacVAlign.oacVAlignTop
            Case msoVerticalAnchor.msoAnchorBottomBaseLine
                convertVAlign = TextData.oacVAlign.oacVAlignBottomBaseLine
            Case msoVerticalAnchor.msoAnchorTopBaseline
                convertVAlign = TextData.oacVAlign.oacVAlignTopBaseline
            Case msoVerticalAnchor.msoVerticalAnchorMixed
                convertVAlign = TextData.oacVAlign.oacVAlignMixed
            Case Else
                convertVAlign = TextData.oacVAlign.oacVAlignOther
        End Select
    End Function

    '' 下線の変換
    Private Function convertUnderline(ByVal underLine As wdUnderline) As FontData.oacTextUnderline
        ' This receives the integer from a Word font's Underline, cast to wdUnderline. Unlisted
        ' values, including WdUndefined for a range with mixed underlines, become
        ' oacUnderlineOther.
        Select Case underLine
            Case wdUnderline.wdUnderlineNone
                convertUnderline = FontData.oacTextUnderline.oacNoUnderline
            Case wdUnderline.wdUnderlineDashHeavy
                convertUnderline = FontData.oacTextUnderline.oacUnderlineDashHeavyLine
            Case wdUnderline.wdUnderlineDash
                convertUnderline = FontData.oacTextUnderline.oacUnderlineDashLine
            Case wdUnderline.wdUnderlineDashLongHeavy
                convertUnderline = FontData.oacTextUnderline.oacUnderlineDashLongHeavyLine
            Case wdUnderline.wdUnderlineDashLong
                convertUnderline = FontData.oacTextUnderline.oacUnderlineDashLongLine
            Case wdUnderline.wdUnderlineDotDashHeavy
                convertUnderline = FontData.oacTextUnderline.oacUnderlineDotDashHeavyLine
            Case wdUnderline.wdUnderlineDotDash
                convertUnderline = FontData.oacTextUnderline.oacUnderlineDotDashLine
            Case wdUnderline.wdUnderlineDotDotDashHeavy
                convertUnderline = FontData.oacTextUnderline.oacUnderlineDotDotDashHeavyLine
            Case wdUnderline.wdUnderlineDotDotDash
                convertUnderline = FontData.oacTextUnderline.oacUnderlineDotDotDashLine
            Case wdUnderline.wdUnderlineDottedHeavy
                convertUnderline = FontData.oacTextUnderline.oacUnderlineDottedHeavyLine
            Case wdUnderline.wdUnderlineDotted
                convertUnderline = FontData.oacTextUnderline.oacUnderlineDottedLine
            Case wdUnderline.wdUnderlineDouble
                convertUnderline = FontData.oacTextUnderline.oacUnderlineDoubleLine
            Case wdUnderline.wdUnderlineSingle
                convertUnderline = FontData.oacTextUnderline.oacUnderlineSingleLine
            Case wdUnderline.wdUnderlineThick
                convertUnderline = FontData.oacTextUnderline.oacUnderlineHeavyLine
            Case wdUnderline.wdUnderlineWavyDouble
                convertUnderline = FontData.oacTextUnderline.oacUnderlineWavyDoubleLine
            Case wdUnderline.wdUnderlineWavyHeavy
                convertUnderline = FontData.oacTextUnderline.oacUnderlineWavyHeavyLine
            Case wdUnderline.wdUnderlineWavy
                convertUnderline = FontData.oacTextUnderline.oacUnderlineWavyLine
            Case wdUnderline.wdUnderlineWords
                convertUnderline = FontData.oacTextUnderline.oacUnderlineWords
            Case Else
                convertUnderline = FontData.oacTextUnderline.oacUnderlineOther
        End Select
    End Function

    '' 段落の配置を水平位置に変換
    Private Function convertParaAlignToHAlign(ByVal wdAlign As wdParagraphAlignment) As TextData.oacHAlign
        ' Distribute and Justify keep distinct targets. Values with no case, such as the Hi, Med,
        ' Low and Thai justify variants, become oacHAlignOther.
        Select Case wdAlign
            Case wdParagraphAlignment.wdAlignParagraphCenter
                convertParaAlignToHAlign = TextData.oacHAlign.oacHAlignCenter
            Case wdParagraphAlignment.wdAlignParagraphDistribute
                convertParaAlignToHAlign = TextData.oacHAlign.oacHAlignDistributed
            Case wdParagraphAlignment.wdAlignParagraphJustify
                convertParaAlignToHAlign = TextData.oacHAlign.oacHAlignJustify
            Case wdParagraphAlignment.wdAlignParagraphLeft
                convertParaAlignToHAlign = TextData.oacHAlign.oacHAlignLeft
            Case wdParagraphAlignment.wdAlignParagraphRight
                convertParaAlignToHAlign = TextData.oacHAlign.oacHAlignRight
            Case Else
                convertParaAlignToHAlign = TextData.oacHAlign.oacHAlignOther
        End Select
    End Function
#End Region

    ''' <summary>
    ''' The version string is read once here and cached. ConvertAutoShapes and getAutoShapeData
    ''' compare it with "12.0", "14.0" and "15.0" to decide whether theme fonts are read and whether
    ''' group children get positions.
    ''' </summary>
    Public Sub New()
        mWordVersion = GetVersion()
    End Sub

#Region "読み取り専用プロパティ"
    Private mWordVersion As String
    ' ワードのバージョン
    Public ReadOnly Property WordVersion() As String
        Get
            WordVersion = mWordVersion
        End Get
    End Property
#End Region


    ''' <summary>
    ''' This returns the value cached at construction, so Word is not queried again.
    ''' </summary>
    Public Function GetAppVersion() As String Implements IFileEditor.GetAppVersion
        Return WordVersion
    End Function
    ''' <summary>
    ''' Both arguments pass straight to OpenDocument.
    ''' </summary>
    Public Sub Open(ByVal fullName As String, ByVal noFindToSave As Boolean) Implements IFileEditor.Open
        OpenDocument(fullName, noFindToSave)
    End Sub

    Public Shadows Sub Dispose() Implements IFileEditor.Dispose
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' The names come from GetPageNames, in the "kind N" form that getPageNoFromPageName parses
    ''' back.
    ''' </summary>
    Public Function GetRangeNames() As String() Implements IFileEditor.GetRangeNames

        Return GetPageNames()

    End Function
    ''' <summary>
    ''' The same resource string prefixes every page name, so changing it changes both GetPageNames
    ''' and getPageNoFromPageName consistently.
    ''' </summary>
    Public Function GetRangeKindName() As String Implements IFileEditor.GetRangeKindName
        Return My.Resources.WordFileEditor_GetRangeKindName_RangeKindName
    End Function
    ''' <summary>
    ''' A throwaway document is made, one shape of the requested type is drawn at the top-left
    ''' corner, and it is copied through the window selection. The copy runs before CloseDocument,
    ''' so the clipboard still holds the shape after the document is closed. If a step throws, the
    ''' Catch closes the document, and the COM references are released in Finally.
    ''' </summary>
    Public Sub CopyNewAutoShape(ByVal autoShapeType As Integer, ByVal width As Double, ByVal height As Double) Implements IFileEditor.CopyNewAutoShape

        Dim wdShapes As Object = Nothing
        Dim wdNewShape As Object = Nothing
        Dim wdRange As Object = Nothing
        Try
            '----- Word
            AddNewDocument()
            wdShapes = mWdDocument.Shapes


            wdNewShape = wdShapes.AddShape(autoShapeType, 0, 0, width, height)
            wdNewShape.Select()
            wdRange = mWdWindow.Selection
            wdRange.Copy()

            CloseDocument()

        Catch
            If mWdDocument IsNot Nothing Then CloseDocument()
            Throw
        Finally
            NAR(wdRange)
            NAR(wdNewShape)
            NAR(wdShapes)
        End Try

    End Sub

    ''' <summary>
    ''' SetAutoShapeSizeRatio stores these ratios. They are stamped onto every AutoShapeData read
    ''' from the page and, in all-copy mode, onto InfoForConvert. Both stay zero until that method
    ''' is called.
    ''' </summary>
    Private mAutoShapeWidthRatio As Double
    Private mAutoShapeHeightRatio As Double
    ''' <summary>
    ''' The shape type argument plays no part; one pair of ratios applies to every shape.
    ''' </summary>
    Public Sub SetAutoShapeSizeRatio(ByVal autoShapetype As Integer, ByVal widthValue As Double, ByVal heightValue As Double) Implements IFileEditor.SetAutoShapeSizeRatio
        mAutoShapeWidthRatio = widthValue
        mAutoShapeHeightRatio = heightValue
    End Sub

    Public Sub CopyShape(ByRef autoShape As Object) Implements IFileEditor.CopyShape
        ' Under the "15.0" version the shape is selected and copied through its application's
        ' Selection; other versions call Copy on the shape itself. Only the selection reference is
        ' released here, and the shape reference stays with the caller.
        If _Globals.GetAppVersion(ConvertRange.eFileKind.word) = "15.0" Then
            Dim shapeApplication As Object = Nothing
            Dim selection As Object = Nothing
            Try
                autoShape.select()
                shapeApplication = autoShape.application
                selection = shapeApplication.selection
                selection.copy()
            Finally
                NAR(selection)
                selection = Nothing
                shapeApplication = Nothing
            End Try
        Else
            autoShape.Copy()
        End If
    End Sub

    ' シェイプと、そのシェイプより大きいサイズのダミー用の四角を
    ' 一緒にコピーし、ダミー用の四角を含め、複数のシェイプを
    ' 一緒に選択したときの座標とシェイプのサイズ・位置の調整を行う
    Public Sub CopyShapeWithDummyRect(ByRef shape As Object, ByRef shapes As Object, data As AutoShapeData, info As InfoForConvert) Implements IFileEditor.CopyShapeWithDummyRect
        ' The shape's bounds are padded on every side and an outline-free rectangle is drawn
        ' there. Its bounds are corrected by a trial paste into Visio, its fill is hidden, and it
        ' is copied together with the shape so the pasted result has a known frame. The corrected
        ' bounds replace data's bounds and rotation is reset to 0, because the rectangle is
        ' axis-aligned. The rectangle is deleted in Finally on every path.
        Dim dummyShape As Object = Nothing
        Dim newSelection As Object = Nothing
        Dim shapeRange As Object = Nothing
        Dim shapeName As String
        Dim wdSelection As Object = Nothing
        Dim pinX As Double, pinY As Double, width As Double, height As Double
        Try
            shapeRange = shape.ShapeRange
            shapeName = shapeRange.Name

            data.GetBound(pinX, pinY, width, height)

            '大きめの四角を作り、コピーのとき一緒にコピーする
            Dim addNum As Double = 10.0
            ' Example: bounds of left 100, top 50, width 60 and height 40 become 90, 40, 80 and
            ' 60, so the rectangle encloses the shape with a margin of 10 on each side.
            pinX -= addNum
            pinY -= addNum
            width += addNum * 2
            height += addNum * 2

            dummyShape = addDummyRect(shapes, pinX, pinY, width, height)

            ' This must run after the rectangle exists and before it is copied with the shape. It
            ' rewrites pinX, pinY, width and height by reference, and those values are what data
            ' receives below.
            adjustRectByDummyRect(dummyShape, info, pinX, pinY, width, height)
            ' The fill is hidden only after the trial copy inside adjustRectByDummyRect. With the
            ' transparent, zero-weight line set in addDummyRect, the rectangle is invisible in the
            ' final copy.
            Dim dummyFill As Object = dummyShape.Fill
            Try
                With dummyFill
                    .Visible = False
                End With
            Finally
                NAR(dummyFill)
            End Try

            ' Both names go into an Object array so Shapes.Range selects the two shapes at once,
            ' with the rectangle named first.
            Dim selectNames() As Object = {dummyShape.Name, shapeName}
            newSelection = shapes.Range(selectNames)
            newSelection.Select()
            wdSelection = mWdWindow.Selection

            wdSelection.Copy()

            ' data is updated only after the copy has run. If any earlier step throws, data keeps
            ' its original bounds and rotation.
            data.PinX = pinX
            data.PinY = pinY
            data.Width = width
            data.Height = height
            data.Rotation = 0
        Finally
            NAR(newSelection)
            NAR(shapeRange)
            NAR(wdSelection)

            ' The rectangle is deleted before its reference is released, and only if AddShape
            ' returned one.
            If Not dummyShape Is Nothing Then
                dummyShape.Delete()
            End If
            NAR(dummyShape)
        End Try

    End Sub
    '' 四角を追加
    Private Function addDummyRect(ByRef xlsShapes As Object, ByVal left As Double, ByVal top As Double, ByVal width As Double, ByVal height As Double) As Object

        Dim xlsDummy As Object = Nothing
        Dim xlsLine As Object

        ' A rectangle is added at the given left, top, width and height. Its line is made fully
        ' transparent with weight 0, so no border shows once pasted.
        xlsDummy = xlsShapes.AddShape(MsoAutoShapeType.msoShapeRectangle, left, top, width, height)
        xlsLine = xlsDummy.Line
        Try
            With xlsLine
                .Transparency = 1
                .Weight = 0
            End With
        Finally
            NAR(xlsLine)
        End Try
        Return xlsDummy

    End Function

    '' 四角をコピーしてワードシェイプと合わせるとき、ワードの図とダミー図形のコピー時のサイズ・座標が
    '' 異なるので、その差分を調整する (単位は1/10ミリにする)
    Private Sub adjustRectByDummyRect(ByRef objRect As Object, info As InfoForConvert, ByRef left As Double, ByRef top As Double, ByRef width As Double, ByRef height As Double)

        ' The dummy rectangle is pasted alone into a fresh page of the temporary Visio document.
        ' The frame of the pasted group is compared with the rectangle inside it, and left, top,
        ' width and height are corrected by that difference, scaled from Visio units back to the
        ' caller's units. info.Page is swapped for the fresh page and restored in Finally.
        Dim selection As Object = Nothing
        Dim tempPage As Visio.Page = info.Page
        ' Adding a page and then deleting the first one leaves Item(1) as the new, empty page, so
        ' the count check below sees only this paste. The caller's page is kept in tempPage.
        info.TempVisDoc.Pages.Add()
        info.TempVisDoc.Pages.Item(1).Delete(0)
        info.Page = info.TempVisDoc.Pages.Item(1)

        Try
            Dim pageShapeCount As Integer = info.Page.Shapes.Count
            objRect.Select()
            selection = mWdWindow.Selection
            selection.Copy()
            info.Paste()

            ' The correction runs only when the paste added exactly one shape; otherwise the
            ' bounds are returned unchanged.
            If info.Page.Shapes.Count = pageShapeCount + 1 Then
                Dim objCopiedRect As Visio.Shape = info.Page.Shapes(info.Page.Shapes.Count)
                Dim objWidth As Double, objHeight As Double, objLeft As Double, objTop As Double
                objWidth = objCopiedRect.Cells("Width").ResultIU
                objHeight = objCopiedRect.Cells("Height").ResultIU
                ' Visio pins sit at the shape centre and its Y axis points up. Left is therefore
                ' PinX minus half the width, and top is PinY plus half the height.
                objLeft = objCopiedRect.Cells("PinX").ResultIU - objWidth * 0.5
                objTop = objCopiedRect.Cells("PinY").ResultIU + objHeight * 0.5
                Try
                    ' Ungrouping leaves the rectangle itself as the last shape on the page. Any
                    ' failure from here on is swallowed, and the bounds stay as they came in.
                    objCopiedRect.Ungroup()
                    NAR(objCopiedRect)
                    objCopiedRect = info.Page.Shapes(info.Page.Shapes.Count)
                    Dim rectWidth As Double, rectHeight As Double, rectLeft As Double, rectTop As Double
                    rectWidth = objCopiedRect.Cells("Width").ResultIU
                    rectHeight = objCopiedRect.Cells("Height").ResultIU
                    rectLeft = objCopiedRect.Cells("PinX").ResultIU - rectWidth * 0.5
                    rectTop = objCopiedRect.Cells("PinY").ResultIU + rectHeight * 0.5
                    objCopiedRect.Delete()
                    NAR(objCopiedRect)

                    '図の座標・サイズ補正
                    left += (objLeft - rectLeft) * (width / rectWidth)
                    top -= (objTop - rectTop) * (height / rectHeight)
                    width = objWidth * (width / rectWidth)
                    height = objHeight * (height / rectHeight)

                Catch
                End Try
            End If
        Finally
            ' The page is restored even after a failure, so the caller keeps pasting into its own
            ' page.
            info.Page = tempPage
            NAR(selection)
        End Try

    End Sub


#Region "オートシェイプ変換結果返却"
    ''' <summary>
    ''' オートシェイプに関する情報を返す
    ''' </summary>
    ''' <param name="pageName">変換対象ページ名</param>
    ''' <remarks></remarks>
    Public Function ConvertAutoShapes(ByVal pageName As String, ByVal progressForm As WaitingForm, info As InfoForConvert) As AutoShapeDatas Implements IFileEditor.ConvertAutoShapes
        ' A first pass reads data for every item on one page, and a second pass converts the
        ' items. Both passes walk the page's Rectangles in the same order and skip tempShape the
        ' same way, so shapeInfos(index) in the second pass is the item read for that shape in the
        ' first. Cancelling in either pass returns Nothing. In all-copy mode the method may
        ' instead copy all selectable shapes at once and return right after the first pass.
        Dim shapeInfos As New AutoShapeDatas
        Dim wdPage As Object = Nothing
        Dim xlsShapes As Object = Nothing
        Dim wdRectangles As Object = Nothing
        Dim wdRectangle As Object = Nothing
        Dim wdRange As Object = Nothing
        Dim wdShapeRange As Object = Nothing
        Dim wdInlineShapes As Object = Nothing
        Dim wdShape As Object = Nothing
        Dim wdInlineShape As Object = Nothing
        Dim xlsInfo As Object = Nothing
        Dim pageNum As Integer
        Dim wdDocumentShapes As Object = Nothing
        Dim tempShape As Object = Nothing
        Try
            ' Theme font names are read only for these versions. For any other version,
            ' mHeadFontNameAscii and mBodyFontNameAscii keep whatever they already held.
            If WordVersion = "12.0" OrElse _
               WordVersion = "14.0" OrElse _
               WordVersion = "15.0" Then
                getThemeFont()
            End If
            Dim data As AutoShapeData

            ' A fresh PageInfo replaces the old one and keeps only PageHeight; every other field
            ' starts at its default.
            Dim pageInfo As New InfoForConvert.PageInfoStruct
            pageInfo.PageHeight = info.PageInfo.PageHeight
            info.PageInfo = pageInfo

            ' 画面境界線表示
            Dim view As Object = Nothing
            Try
                view = mWdWindow.View
                With view
                    ' The window view is changed here and left that way after the conversion ends.
                    .Type = 3 ' - Type - wdPrintView
                    .DisplayPageBoundaries = True
                End With
            Finally
                NAR(view)
            End Try

            ' Wordで指定されたページの図形の情報を取得する
            Try
                ' A failure to parse the name or to fetch the page is rethrown as one error naming
                ' the page, which ends the conversion.
                pageNum = getPageNoFromPageName(pageName)
                wdPage = mWdPages.Item(pageNum)

            Catch
                ' 変換対象ページがワードファイル内に見つからないのは致命的
                Throw New Exception(String.Format(My.Resources.WordFileEditor_ConvertAutoShapes_ErrNotFoundPage, pageName))
            End Try

            ' The count follows the same rectangle walk as the two passes, so ProgressBar1.Maximum
            ' equals the number of items they visit.
            Dim shapesCount As Integer = getShapesCount(wdPage)

            ' プログレスバー
            progressForm.lblText.Text = My.Resources.WordFileEditor_ConvertAutoShapes_WaitForGetData
            progressForm.ProgressBar1.Maximum = shapesCount
            progressForm.ProgressBar1.Value = 0

            wdRectangle = Nothing
            wdRange = Nothing
            wdShapeRange = Nothing
            wdShape = Nothing
            wdInlineShapes = Nothing
            wdInlineShape = Nothing
            xlsInfo = Nothing

            ' 全コピー用
            Dim exceptSelectList As New ArrayList
            ' selectedList collects the names that could not be selected together, which allCopy
            ' later deletes. exceptSelectList collects the names that could.
            Dim selectedList As New ArrayList
            ' Both start at Double.MaxValue so the first selectable shape always replaces them.
            ' The two minima are tracked independently and may come from different shapes.
            Dim selectTopLeft As Double = Double.MaxValue
            Dim selectTopTop As Double = Double.MaxValue
            Dim selectTopData As AutoShapeData = Nothing

            wdDocumentShapes = mWdDocument.Shapes
            ' tempShape is a zero-size rectangle that seeds exceptSelectList, so every selection
            ' trial includes at least one other shape. It is skipped in both passes and deleted in
            ' the outer Finally.
            If info.ConvertMode = InfoForConvert.eConvertMode.AllCopy Then
                tempShape = wdDocumentShapes.AddShape(MsoAutoShapeType.msoShapeRectangle, 0, 0, 0, 0)
                exceptSelectList.Add(tempShape.Name)
            End If

            wdRectangles = wdPage.Rectangles
            ' 各図形の情報を取得する
            For Each wdRectangle In wdRectangles
                Try
                    ' Shape rectangles list floating shapes through their range's ShapeRange. Text
                    ' rectangles are searched for inline shapes. All other rectangle kinds are
                    ' ignored.
                    Select Case wdRectangle.RectangleType
                        Case wdRectangleType.wdShapeRectangle
                            '' シェイプ
                            wdRange = wdRectangle.Range
                            ' Continue For moves on to the next rectangle, and the Finally below
                            ' still releases the COM references.
                            If wdRange Is Nothing Then Continue For
                            wdShapeRange = wdRange.ShapeRange
                            If wdShapeRange Is Nothing Then Continue For
                            For Each wdShape In wdShapeRange
                                data = New AutoShapeData
                                Try
                                    ' グループ解除で消える図形は除く
                                    If Not tempShape Is Nothing AndAlso _
                                    wdShape.Name = tempShape.Name Then
                                        ' This skip must match the one in the second pass, or the
                                        ' shapeInfos indexes would shift.
                                        Continue For
                                    End If
                                    Try
                                        ' The rectangle's bounds are passed as a
                                        ' Drawing.Rectangle, whose Integer fields round Word's
                                        ' coordinates to whole numbers. With isParent True,
                                        ' getAutoShapeData centres the shape on those bounds.
                                        data.Name = wdShape.Name ' 図形名
                                        ' オートシェイプの位置や回転等の情報を取得
                                        getAutoShapeData(wdShape, data, Nothing, True, New Drawing.Rectangle(wdRectangle.Left, wdRectangle.Top, wdRectangle.Width, wdRectangle.Height), info)
                                    Catch ex As Exception
                                        ' A failed read still adds the item, flagged and logged,
                                        ' so indexing in the second pass stays aligned.
                                        data.ErrBeforeGetData = True
                                        Dim log As New ConvertLog
                                        log.Kind = ConvertLog.LogKings._Error
                                        log.Message = My.Resources.WordFileEditor_getAutoShapeData_ErrCommon
                                        log.Exception = ex
                                        data.ConvertLogs.Add(log)
                                    End Try

                                    shapeInfos.Add(data)
                                    ' 全コピー
                                    If info.ConvertMode = InfoForConvert.eConvertMode.AllCopy Then
                                        ' checkSelectShape tries to select this shape together
                                        ' with all shapes accepted so far. If that fails, the
                                        ' shape moves to the delete list, and ErrAllSelect makes
                                        ' the caller convert shapes one by one.
                                        If checkSelectShape(data, exceptSelectList, selectedList, wdDocumentShapes) Then
                                            If data.PinX < selectTopLeft Then
                                                selectTopLeft = data.PinX
                                            End If
                                            If data.PinY < selectTopTop Then
                                                selectTopTop = data.PinY
                                            End If
                                            ' This holds the last shape that passed the check,
                                            ' which is used when exactly one shape is selectable.
                                            selectTopData = data
                                        Else
                                            ' いずれか1つでも選択不可の場合、個別変換に切り替える
                                            info.ErrAllSelect = True
                                        End If
                                    End If

                                    ' DoEvents lets the progress form repaint and handle a Cancel
                                    ' click between items.
                                    incrementProgressBar(progressForm.ProgressBar1)
                                    progressForm.Refresh()
                                    Application.DoEvents()
                                    If progressForm.Cancel Then
                                        Return Nothing
                                    End If
                                Finally
                                    NAR(wdShape)
                                End Try
                            Next
                        Case wdRectangleType.wdTextRectangle
                            ' テキストボックスの時
                            ' (サイズ変更不可)
                            wdRange = wdRectangle.Range
                            If wdRange Is Nothing Then Continue For
                            wdInlineShapes = wdRange.InlineShapes
                            If wdInlineShapes Is Nothing Then Continue For

                            ' Item numbers inline shapes from 1.
                            For totalIndex As Integer = 1 To wdInlineShapes.Count
                                data = New AutoShapeData
                                Try
                                    wdInlineShape = wdInlineShapes.Item(totalIndex)
                                    ' getInlineShapeData logs its own errors, so this Catch only
                                    ' covers failures of Item itself.
                                    getInlineShapeData(wdInlineShape, data)

                                Catch ex As Exception
                                    data.ErrBeforeGetData = True
                                    Dim log As New ConvertLog
                                    log.Kind = ConvertLog.LogKings._Error
                                    log.Message = My.Resources.WordFileEditor_getAutoShapeData_ErrCommon
                                    log.Exception = ex
                                    data.ConvertLogs.Add(log)
                                Finally
                                    NAR(wdInlineShape)
                                End Try
                                ' Inline shapes never join the all-copy selection, so in all-copy
                                ' mode any inline shape sets ErrAllSelect.
                                shapeInfos.Add(data)

                                ' 全コピー
                                If info.ConvertMode = InfoForConvert.eConvertMode.AllCopy Then
                                    ' いずれか1つでも選択不可の場合、個別変換に切り替える
                                    info.ErrAllSelect = True
                                End If
                                incrementProgressBar(progressForm.ProgressBar1)
                                progressForm.Refresh()
                                Application.DoEvents()
                                If progressForm.Cancel Then
                                    Return Nothing
                                End If
                            Next

                    End Select
                Catch ex As Exception
                Finally
                    ' These references are released after every rectangle. An exception inside a
                    ' rectangle is swallowed, and the loop moves on to the next rectangle.
                    NAR(wdInlineShapes)
                    NAR(wdShapeRange)
                    NAR(wdRange)
                    NAR(wdRectangle)
                    NAR(wdRectangles)
                End Try
            Next

            ' 全コピー
            If info.ConvertMode = InfoForConvert.eConvertMode.AllCopy Then
                ' With zero or one item the all-copy path is abandoned: the mode becomes ToImage
                ' and the second pass converts the items.
                If shapeInfos.Count <= 1 Then
                    info.ConvertMode = InfoForConvert.eConvertMode.ToImage ' 1つの図のみの場合、変換モードを「画像」とする
                Else
                    ' Removing the seed leaves only real shapes. Example: three selectable shapes
                    ' give a count of 3 and use allCopy; one selectable shape gives 1 and uses the
                    ' single-shape path.
                    exceptSelectList.Remove(tempShape.Name)

                    If exceptSelectList.Count = 1 Then
                        Dim wdCopyRange As Object = Nothing
                        Dim wdSelection As Object = Nothing
                        Try
                            ' The lone shape is converted through convertProc in ToImage mode. The
                            ' mode is set back to AllCopy in Finally, so the caller still sees
                            ' all-copy.
                            wdCopyRange = wdDocumentShapes.Item(selectTopData.Name)
                            wdCopyRange.Select()

                            info.ConvertMode = InfoForConvert.eConvertMode.ToImage ' 1つの図のみの場合、変換モードを「画像」とする
                            wdSelection = mWdWindow.Selection
                            selectTopData.convertProc(selectTopData, Nothing, info, wdSelection, wdDocumentShapes)
                        Finally
                            info.ConvertMode = InfoForConvert.eConvertMode.AllCopy
                            NAR(wdSelection)
                            NAR(wdCopyRange)
                        End Try
                    ElseIf exceptSelectList.Count > 1 Then
                        ' allCopy deletes the shapes that failed the check from the document
                        ' before copying the rest. The selection count, the top-left minima and
                        ' the ratios are then recorded for the paste.
                        allCopy(exceptSelectList, selectedList, wdDocumentShapes)
                        info.SelectCount = exceptSelectList.Count
                        info.Left = selectTopLeft
                        info.Top = selectTopTop
                        info.HeightRatio = mAutoShapeHeightRatio
                        info.WidthRatio = mAutoShapeWidthRatio
                    End If

                    ' -----
                    Return shapeInfos
                End If
            End If

            ' プログレスバー
            progressForm.lblText.Text = My.Resources.WordFileEditor_ConvertAutoShapes_WaitForConvert
            ' The bar restarts for the conversion pass, and here incrementProgressBar receives the
            ' running index.
            progressForm.ProgressBar1.Value = 0

            wdRectangles = wdPage.Rectangles
            ' インデックス
            Dim index As Integer = 0
            For Each wdRectangle In wdRectangles
                Try
                    Select Case wdRectangle.RectangleType
                        Case wdRectangleType.wdShapeRectangle

                            wdRange = wdRectangle.Range

                            If wdRange Is Nothing Then Continue For
                            wdShapeRange = wdRange.ShapeRange
                            If wdShapeRange Is Nothing Then Continue For
                            For Each wdShape In wdShapeRange
                                If Not tempShape Is Nothing AndAlso _
                                wdShape.Name = tempShape.Name Then
                                    Continue For
                                End If
                                ' index counts items across all rectangles in the order shapeInfos
                                ' was filled.
                                Dim data2 As AutoShapeData = shapeInfos(index)

                                Try

                                    ' Selecting the shape means convertProc receives the live
                                    ' window selection.
                                    wdShape.Select()

                                    xlsInfo = mWdWindow.Selection

                                    data2.convertProc(data2, Nothing, info, xlsInfo, wdDocumentShapes)

                                Catch ex As Exception
                                    ' コンバート時にエラーが発生した図
                                    Dim log As New ConvertLog
                                    log.Message = My.Resources.WordFileEditor_ConvertAutoShapes_ErrConvert
                                    log.Exception = ex
                                    log.Kind = ConvertLog.LogKings._Error

                                    data2.ConvertLogs.Add(log)
                                Finally
                                    NAR(xlsInfo)
                                    NAR(wdShape)
                                End Try
                                ' index advances even when a conversion failed, so later items
                                ' stay aligned.
                                index += 1

                                incrementProgressBar(progressForm.ProgressBar1, index)
                                progressForm.Refresh()
                                Application.DoEvents()
                                If progressForm.Cancel Then
                                    Return Nothing
                                End If
                            Next
                        Case wdRectangleType.wdTextRectangle
                            ' テキストボックスの時
                            ' (サイズ変更不可)
                            wdRange = wdRectangle.Range
                            If wdRange Is Nothing Then Continue For
                            wdInlineShapes = wdRange.InlineShapes
                            If wdInlineShapes Is Nothing Then Continue For

                            For totalIndex As Integer = 1 To wdInlineShapes.Count
                                wdInlineShape = wdInlineShapes.Item(totalIndex)
                                ' The item is fetched before the Try, so a failing Item abandons
                                ' the rest of this rectangle through the outer Catch.
                                Dim data2 As AutoShapeData = shapeInfos(index)
                                Try
                                    ' For inline shapes, convertProc receives the inline shape's
                                    ' Range instead of a selection.
                                    xlsInfo = wdInlineShape.Range

                                    data2.convertProc(data2, Nothing, info, xlsInfo, wdDocumentShapes)

                                Catch ex As Exception
                                    ' コンバート時にエラーが発生した図
                                    Dim log As New ConvertLog
                                    log.Message = My.Resources.WordFileEditor_ConvertAutoShapes_ErrConvert
                                    log.Exception = ex
                                    log.Kind = ConvertLog.LogKings._Error

                                    data2.ConvertLogs.Add(log)
                                Finally
                                    NAR(xlsInfo)
                                    NAR(wdInlineShape)
                                End Try

                                index += 1
                                ' プログレス
                                incrementProgressBar(progressForm.ProgressBar1, index)
                                progressForm.Refresh()
                                Application.DoEvents()
                                If progressForm.Cancel Then
                                    Return Nothing
                                End If
                            Next

                    End Select
                Catch ex As Exception
                Finally
                    NAR(wdShapeRange)
                    NAR(wdInlineShapes)
                    NAR(wdRange)
                    NAR(wdRectangle)
                    NAR(wdRectangles)
                End Try
            Next
            ' This return covers all modes other than all-copy, and all-copy runs that fell back.
            ' Every item read in the first pass is returned with its logs.
            Return shapeInfos
        Finally
            ' The seed rectangle is deleted on every exit, including cancel and errors.
            If Not tempShape Is Nothing Then
                tempShape.Delete()
                NAR(tempShape)
            End If
            NAR(wdPage)
            NAR(wdDocumentShapes)
        End Try

    End Function

#End Region

#Region "オートシェイプ取得"



    '' プログレスバーのプログレスの進み具合を進める
    Private Sub incrementProgressBar(ByRef targetBar As ProgressBar, Optional ByRef cntVal As Integer = 0)
        ' The bar advances by one only while Maximum exceeds cntVal. The first pass passes no
        ' count; the second passes the number of items done. Example: with Maximum 5 and cntVal 5,
        ' no increment happens.
        If targetBar.Maximum > cntVal Then
            targetBar.Value += 1
        End If
    End Sub
    '' ワードの全コピー機能を使用する
    Private Sub allCopy(ByVal selList As ArrayList, ByVal delList As ArrayList, ByVal shapes As Object)
        Dim selArray() As Object = Nothing
        Dim wdSel As Object
        Dim wd As Object = Nothing
        Dim wdObjName As String = Nothing

        ' Shapes that could not join the selection are deleted from the document first, so the
        ' remaining names can be selected and copied as one range.
        For Each name As Object In delList
            Try
                wdObjName = name
                wd = shapes.Item(wdObjName)
                wd.Delete()
            Finally
                NAR(wd)
            End Try
        Next
        ' The ArrayList is copied into an Object array because Shapes.Range takes an array of
        ' names.
        Array.Resize(selArray, selList.Count)
        selList.CopyTo(selArray)
        wdSel = Nothing
        Dim wdRng As Object = Nothing
        Try
            wdRng = shapes.Range(selArray)
            wdRng.Select()
            ' The copy goes through the application's Selection after the range is selected.
            wdSel = mWdApplication.Selection
            wdSel.Copy()
        Finally
            NAR(wdSel)
            NAR(wdRng)
        End Try
    End Sub
    ''' <summary>
    ''' グループの中にいろんな図が混ざっている場合、
    ''' 「Copy」すると座標や大きさが変になるので除外する
    ''' </summary>
    Private Function checkSelectShape(ByVal data As AutoShapeData, ByVal aryList As ArrayList, ByVal delList As ArrayList, ByVal xlsShapes As Object) As Boolean
        Dim xlsSheet As Object = Nothing
        Dim xlsSel() As Object = Nothing
        checkSelectShape = False
        Try
            ' The name is added before the trial. A successful Select keeps it in aryList and
            ' returns True. A failure moves it from aryList to delList and returns False. The
            ' selection left behind is that of the shapes accepted so far.
            aryList.Add(data.Name)
            Array.Resize(xlsSel, aryList.Count)
            aryList.CopyTo(xlsSel)
            Try
                xlsSheet = xlsShapes.Range(xlsSel)
                xlsSheet.Select()
                checkSelectShape = True
            Catch
                aryList.Remove(data.Name)
                delList.Add(data.Name)
            Finally
                NAR(xlsSheet)
            End Try
        Finally

        End Try
    End Function

    '' シェイプの数の計算
    Private Function getShapesCount(ByRef wdPage As Object) As Integer

        Dim wdRectangles As Object = Nothing
        Dim wdRectangle As Object = Nothing
        Dim wdRange As Object = Nothing
        Dim wdShapeRange As Object = Nothing
        Dim wdInlineShapes As Object = Nothing
        Dim shapesCount As Integer = 0

        Try
            wdRectangles = wdPage.Rectangles
            ' Floating shapes are counted from each shape rectangle's ShapeRange, and inline
            ' shapes from each text rectangle's InlineShapes. A rectangle that throws is swallowed
            ' and adds nothing.
            For Each wdRectangle In wdRectangles
                Try
                    Select Case wdRectangle.RectangleType
                        Case wdRectangleType.wdShapeRectangle
                            wdRange = wdRectangle.Range
                            If wdRange Is Nothing Then Continue For
                            wdShapeRange = wdRange.ShapeRange
                            If Not wdShapeRange Is Nothing Then
                                shapesCount += wdShapeRange.Count
                            End If
                        Case wdRectangleType.wdTextRectangle
                            '' テキストボックス
                            wdRange = wdRectangle.Range
                            If wdRange Is Nothing Then Continue For
                            wdInlineShapes = wdRange.InlineShapes
                            If Not wdInlineShapes Is Nothing Then
                                shapesCount += wdInlineShapes.Count
                            End If
                    End Select
                Catch ex As Exception
                Finally
                    NAR(wdInlineShapes)
                    NAR(wdShapeRange)
                    NAR(wdRange)
                    NAR(wdRectangle)
                End Try
            Next
        Finally
            NAR(wdRectangles)
        End Try
        Return shapesCount

    End Function

    '' インラインシェイプのデータを取得
    Private Sub getInlineShapeData(ByRef wdInlineShape As Object, ByVal data As AutoShapeData)
        Try
            Dim wdRange As Object = Nothing
            Try
                wdRange = wdInlineShape.Range
                ' The name comes from a resource format and the page number of the shape's range,
                ' so it depends only on the page number.
                data.Name = String.Format(My.Resources.WordFileEditor_ConvertAutoShapes_InlineShapeName, wdRange.Information(3)) 'wdActiveEndPageNumber = 3
                ' Pictures, embedded objects, charts, diagrams, locked canvases and SmartArt
                ' become msoPicture. Every other inline type, such as horizontal lines, becomes
                ' msoShapeTypeMixed.
                Select Case CType(wdInlineShape.Type, wdInlineShapeType)
                    Case wdInlineShapeType.wdInlineShapeEmbeddedOLEObject, _
                    wdInlineShapeType.wdInlineShapePicture, _
                    wdInlineShapeType.wdInlineShapeChart, _
                    wdInlineShapeType.wdInlineShapeDiagram, _
                    wdInlineShapeType.wdInlineShapeLockedCanvas, _
                    wdInlineShapeType.wdInlineShapeSmartArt
                        ' 図の場合
                        data.Type = AutoShapeData.MsoShapeType.msoPicture
                    Case Else
                        data.Type = AutoShapeData.MsoShapeType.msoShapeTypeMixed
                End Select

                ' The position comes from the range's page-relative position, not from the shape.
                ' No rotation, flip or connector data is read for inline shapes.
                data.PinX = wdRange.Information(5) 'wdHorizontalPositionRelativeToPage = 5 水平方向の位置
                data.PinY = wdRange.Information(6) 'wdVerticalPositionRelativeToPage = 6 垂直方向の位置
                data.Width = wdInlineShape.Width
                data.Height = wdInlineShape.Height
                data.WidthRatio = mAutoShapeWidthRatio
                data.HeightRatio = mAutoShapeHeightRatio
            Finally
                NAR(wdRange)
            End Try
        Catch ex As Exception
            ' Errors are logged on data instead of thrown, so the caller always gets an item to
            ' add.
            data.ErrBeforeGetData = True
            Dim log As New ConvertLog
            log.Kind = ConvertLog.LogKings._Error
            log.Message = My.Resources.WordFileEditor_getAutoShapeData_ErrCommon
            log.Exception = ex
            data.ConvertLogs.Add(log)
        End Try
    End Sub
    '' オートシェイプの位置や回転等の情報を取得
    Private Sub getAutoShapeData(ByRef wdShape As Object, ByVal data As AutoShapeData, ByVal canvasData As AutoShapeData, ByVal isParent As Boolean, ByVal rect As Drawing.Rectangle, info As InfoForConvert)
        Dim groupRect As Drawing.Rectangle

        Try

            ' Common geometry is read first, then data for the shape's type, recursing into group
            ' and canvas items. An exception anywhere is logged on data, and the fields read
            ' before it are kept.
            data.Name = wdShape.Name
            data.Type = wdShape.Type
            data.AutoShapeType = wdShape.AutoShapeType

            data.Width = wdShape.Width
            data.Height = wdShape.Height
            data.WidthRatio = mAutoShapeWidthRatio
            data.HeightRatio = mAutoShapeHeightRatio

            ' A top-level shape's top-left comes from centring its own size on the rectangle's
            ' bounds. Example: rect X 100, Width 80 and shape Width 60 give PinX 100 + 40 - 30 =
            ' 110.
            If isParent Then
                data.PinX = rect.X + rect.Width * 0.5 - data.Width * 0.5
                data.PinY = rect.Y + rect.Height * 0.5 - data.Height * 0.5
            Else
                ' Group and canvas children get positions only under these versions: Left and Top
                ' times 20, offset by the canvas's PinX and PinY when inside a canvas. Under other
                ' versions their PinX and PinY stay at their defaults.
                Select Case WordVersion
                    Case "12.0", "14.0", "15.0"
                        If Not canvasData Is Nothing Then
                            data.PinX = canvasData.PinX + wdShape.Left * 20
                            data.PinY = canvasData.PinY + wdShape.Top * 20
                        Else
                            data.PinX = wdShape.Left * 20
                            data.PinY = wdShape.Top * 20
                        End If
                End Select
            End If
            data.Rotation = wdShape.Rotation
            data.Connector = wdShape.Connector
            data.HorizontalFlip = wdShape.HorizontalFlip
            data.VerticalFlip = wdShape.VerticalFlip
            ' Connection details are read only for connectors, and connectors also skip the text
            ' read below.
            If data.Connector Then
                data.ConnectorData = getConnectorData(wdShape)
            End If

            ' 図形の種類に応じてオートシェイプのデータを格納する
            Select Case data.Type
                Case AutoShapeData.MsoShapeType.msoAutoShape, _
                AutoShapeData.MsoShapeType.msoCallout, _
                AutoShapeData.MsoShapeType.msoTextBox
                    ' オートシェイプ、コネクタ、ベクトル、囲い線の場合
                    ' テキスト

                    If Not data.Connector Then
                        data.TextData = getTextData(wdShape, info)
                    End If
                    data.LineData = getLineData(wdShape)
                    data.FillData = getFillData(wdShape)

                    ' Callouts, and AutoShapeType values 105 through 108, get adjustment values
                    ' and control handles built from them. Their position is then recomputed from
                    ' those handles, replacing the centring above.
                    If data.Type = AutoShapeData.MsoShapeType.msoCallout OrElse _
                       (data.AutoShapeType >= 105 And data.AutoShapeType <= 108) Then
                        '吹き出しを変換する場合
                        data.AdjustmentsData = getAdjustmentsData(wdShape)
                        'multiplierには吹き出しの先へ移動させる割合を設定する
                        data.CalloutControlHandles = getCalloutControlHandles(data)
                        recalcCalloutPosition(data, rect, wdShape)
                    End If

                Case AutoShapeData.MsoShapeType.msoFreeform, _
                AutoShapeData.MsoShapeType.msoLine
                    ' フリーフォーム・線情報
                    data.LineData = getLineData(wdShape)
                Case AutoShapeData.MsoShapeType.msoGroup, AutoShapeData.MsoShapeType.msoCanvas
                    ' グループの場合
                    If data.Type = AutoShapeData.MsoShapeType.msoCanvas Then
                        canvasData = data
                    End If
                    Dim wdShapes As Object = Nothing
                    Try
                        ' Groups expose GroupItems. When reading that property throws, the shape
                        ' is read as a canvas through CanvasItems.
                        wdShapes = wdShape.GroupItems
                    Catch
                        ' グループ内部のシェイプの情報を得る
                        wdShapes = wdShape.CanvasItems
                    End Try
                    Try

                        For index As Integer = 1 To wdShapes.Count
                            Dim shapeData As New AutoShapeData
                            Dim tempShape As Object = wdShapes.Item(index)
                            Try
                                ' グループ内部のシェイプの情報を得る
                                shapeData.Name = tempShape.Name
                                ' Children are read with isParent False, so their positions come
                                ' from their own Left and Top.
                                getAutoShapeData(tempShape, shapeData, canvasData, False, groupRect, info)
                                data.GroupItems.Add(shapeData)
                            Finally
                                NAR(tempShape)
                            End Try
                        Next
                    Finally
                        NAR(wdShapes)
                    End Try
                ' These types need no extra data; only the common fields above are filled.
                Case AutoShapeData.MsoShapeType.msoChart, _
                AutoShapeData.MsoShapeType.msoComment, _
                AutoShapeData.MsoShapeType.msoEmbeddedOLEObject, _
                AutoShapeData.MsoShapeType.msoFormControl, _
                AutoShapeData.MsoShapeType.msoLinkedOLEObject, _
                AutoShapeData.MsoShapeType.msoLinkedPicture, _
                AutoShapeData.MsoShapeType.msoOLEControlObject, _
                AutoShapeData.MsoShapeType.msoPicture, _
                AutoShapeData.MsoShapeType.msoPlaceFolder, _
                AutoShapeData.MsoShapeType.msoTextEffect, _
                AutoShapeData.MsoShapeType.msoMedia, _
                AutoShapeData.MsoShapeType.msoScriptAnchor, _
                AutoShapeData.MsoShapeType.msoTable
                    ' 図として取り込む


            End Select
        Catch ex As Exception
            Dim log As New ConvertLog
            log.Message = My.Resources.WordFileEditor_getAutoShapeData_ErrCommon
            log.Exception = ex
            log.Kind = ConvertLog.LogKings._Error

            data.ConvertLogs.Add(log)
        End Try
    End Sub
    ''' <summary>
    ''' テキスト情報
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function getTextData(ByRef objShape As Object, info As InfoForConvert) As TextData
        Dim txtData As TextData = Nothing
        Dim wdTextFrame As Object = Nothing
        Dim wdTextRange As Object = Nothing
        Dim wdCharacters As Object = Nothing

        Try
            wdTextFrame = objShape.TextFrame
            ' A missing text frame, or HasText of 0, returns Nothing, so data.TextData stays unset
            ' for shapes without text.
            If wdTextFrame Is Nothing OrElse wdTextFrame.HasText = 0 Then
                Return Nothing
            End If
            wdTextRange = wdTextFrame.TextRange

            wdCharacters = wdTextRange.Characters()

            txtData = New TextData

            ' テキストボックス内部の余白
            txtData.MarginBottom = wdTextFrame.MarginBottom
            txtData.MarginLeft = wdTextFrame.MarginLeft
            txtData.MarginRight = wdTextFrame.MarginRight
            txtData.MarginTop = wdTextFrame.MarginTop

            ' テキストの方向
            txtData.Orientation = wdTextFrame.Orientation()

            ' テキスト
            ' ★パラグラフは落とす
            txtData.Text = wdTextRange.Text.Replace(Char.ConvertFromUtf32(13), Char.ConvertFromUtf32(10))

            '' 縦書きの場合、左書き
            Select Case txtData.Orientation
                ' Text is taken with every carriage return turned into a line feed. Horizontal
                ' text and these three orientations anchor at the top; any other orientation
                ' anchors at the bottom.
                Case TextData.MsoTextOrientation.msoTextOrientationHorizontal, _
                    TextData.MsoTextOrientation.msoTextOrientationDownward, _
                    TextData.MsoTextOrientation.msoTextOrientationVerticalFarEast, _
                    TextData.MsoTextOrientation.msoTextOrientationHorizontalRotatedFarEast
                    '横書き
                    txtData.VerticalAlignment = TextData.oacVAlign.oacVAlignTop
                Case Else
                    '縦書き
                    txtData.VerticalAlignment = TextData.oacVAlign.oacVAlignBottom
            End Select

            ' ワードに垂直の位置指定がないため、左からの書式とする


            '※ワードは文字列単位で設定になっているため、Visioに変換できる単位は最小の文字数とする
            '   親切の解除は行えない
            '※箇条書きの設定は行えない


            '★新規追加する場合、初期値をいれなければならない
            txtData.DoCopyText = True

        Finally

            NAR(wdCharacters)
            NAR(wdTextRange)
            NAR(wdTextFrame)
        End Try
        ' DoCopyText is always True on a TextData returned from here.
        Return txtData
    End Function

    Public Sub CopyText(ByRef objShapes As Object, ByRef shape As Object, ByVal data As AutoShapeData) Implements IFileEditor.CopyText

        Dim objShape As Object = Nothing
        Dim wdTextFrame As Object = Nothing
        Dim wdTextRange As Object = Nothing
        Try
            ' The shape is looked up by data.Name in whichever collection is passed, and its whole
            ' TextRange goes to the clipboard.
            objShape = objShapes.Item(data.Name)
            wdTextFrame = objShape.TextFrame
            wdTextRange = wdTextFrame.TextRange
            wdTextRange.Copy()

        Finally
            NAR(wdTextRange)
            NAR(wdTextFrame)
            NAR(objShape)
        End Try

    End Sub

    Public Sub CopyTextForCanvas(ByVal objShapes As Object, ByVal data As AutoShapeData, ByVal parentData As AutoShapeData)
        Dim wdCanvasShapes As Object = Nothing
        Try
            ' The text shape is looked up among the parent's CanvasItems. When the parent has
            ' none, the lookup falls back to the top-level collection.
            wdCanvasShapes = getCanvasShapes(objShapes, parentData)
            If Not wdCanvasShapes Is Nothing Then
                CopyText(wdCanvasShapes, Nothing, data)
            Else
                CopyText(objShapes, Nothing, data)
            End If
        Finally
            NAR(wdCanvasShapes)
        End Try
    End Sub

    Private Function getCanvasShapes(ByVal wdShapes As Object, ByVal canvasData As AutoShapeData) As Object
        Dim wdShape As Object = Nothing
        Dim wdCanvasItems As Object = Nothing
        Try
            wdShape = wdShapes.Item(canvasData.Name)
            Try
                ' A failure reading CanvasItems is swallowed and returns Nothing, which the caller
                ' treats as "search the top-level shapes". A failure of Item for the parent's name
                ' still propagates.
                wdCanvasItems = wdShape.CanvasItems
            Catch ex As Exception

            End Try
        Finally
        End Try
        Return wdCanvasItems
    End Function

    Public Sub CopyTextForGroup(ByVal objShapes As Object, ByVal data As AutoShapeData, ByVal parentData As AutoShapeData)
        Dim wdGroupShapes As Object = Nothing
        Try
            ' This uses the same fallback as CopyTextForCanvas, but through the parent's
            ' GroupItems.
            wdGroupShapes = getGroupShapes(objShapes, parentData)
            If Not wdGroupShapes Is Nothing Then
                CopyText(wdGroupShapes, Nothing, data)
            Else
                CopyText(objShapes, Nothing, data)
            End If
        Finally
            NAR(wdGroupShapes)
        End Try
    End Sub

    Private Function getGroupShapes(ByVal wdShapes As Object, ByVal groupData As AutoShapeData) As Object
        Dim wdShape As Object = Nothing
        Dim wdGroupItems As Object = Nothing
        Try
            wdShape = wdShapes.Item(groupData.Name)
            Try
                ' A failure reading GroupItems is swallowed and returns Nothing, so the caller
                ' searches the top-level shapes instead.
                wdGroupItems = wdShape.GroupItems
            Catch ex As Exception

            End Try
        Finally
        End Try
        Return wdGroupItems
    End Function

    Private Function getCharacterData(ByRef textRange As Object, ByVal pos As Integer) As CharactersData
        Dim charData As CharactersData
        Dim wdCharacter As Object = Nothing
        Dim wdFont As Object = Nothing
        charData = Nothing
        Dim chFont As FontData = Nothing
        Try
            ' The single character at the 1-based pos is read; EndPos of pos + 1 marks one
            ' character.
            wdCharacter = textRange.Characters(pos)
            wdFont = wdCharacter.Font

            charData = New CharactersData
            chFont = New FontData

            ''ワードの文字の位置 1スタート
            ''要素数 1スタート
            charData.BeginPos = pos
            charData.EndPos = pos + 1
            charData.FontData = chFont
            chFont.Name = wdFont.NameAscii
            ' Word reports theme fonts by placeholder names. The ASCII placeholders are replaced
            ' with the theme names read by getThemeFont, while the far-east placeholders have
            ' empty cases and keep the placeholder.
            Select Case chFont.Name
                Case My.Resources.WordFileEditor_getThemeFontName_BodyFontNameAscii
                    chFont.Name = mBodyFontNameAscii
                Case My.Resources.WordFileEditor_getThemeFontName_BodyFontNameFarEast
                Case My.Resources.WordFileEditor_getThemeFontName_HeadFontNameAscii
                    chFont.Name = mHeadFontNameAscii
                Case My.Resources.WordFileEditor_getThemeFontName_HeadFontNameFarEast
            End Select

            chFont.NameFarEast = wdFont.NameFarEast
            Select Case chFont.NameFarEast
                Case My.Resources.WordFileEditor_getThemeFontName_BodyFontNameAscii
                    chFont.NameFarEast = mBodyFontNameAscii
                Case My.Resources.WordFileEditor_getThemeFontName_BodyFontNameFarEast
                Case My.Resources.WordFileEditor_getThemeFontName_HeadFontNameAscii
                    chFont.NameFarEast = mHeadFontNameAscii
                Case My.Resources.WordFileEditor_getThemeFontName_HeadFontNameFarEast
            End Select

            chFont.Size = wdFont.Size
            chFont.Spacing = wdFont.Spacing
            chFont.Underline = convertUnderline(CType(wdFont.Underline, wdUnderline))
            ' 色の取得 (参照先テーマカラー及び色種別を特定)
            Dim fontColour = QueryColour(wdFont.Color)
            chFont.Color = fontColour.RGB

            ' Each flag is copied only when it is not WdUndefined, so mixed formatting keeps
            ' FontData's default.
            If wdFont.Bold <> WdUndefined Then
                chFont.Bold = wdFont.Bold
            End If
            If wdFont.Italic <> WdUndefined Then
                chFont.Italic = wdFont.Italic
            End If
            If wdFont.StrikeThrough <> WdUndefined Then
                chFont.Strikethrough = wdFont.StrikeThrough
            End If
            If wdFont.DoubleStrikeThrough <> WdUndefined Then
                chFont.DoubleStrikethrough = wdFont.DoubleStrikeThrough
            End If
            If wdFont.Subscript <> WdUndefined Then
                chFont.Subscript = wdFont.Subscript
            End If
            If wdFont.Superscript <> WdUndefined Then
                chFont.Superscript = wdFont.Superscript
            End If


        Finally
            NAR(wdFont)
            NAR(wdCharacter)
        End Try
        Return charData
    End Function

    Private Function getLineData(ByRef pptShape As Object) As LineData
        Dim lineInfo As New LineData
        Dim pptLine As Object = Nothing
        Dim pptForeColor As Object = Nothing
        Try
            ' The shape's Line and its ForeColor are read. The COM integers are cast to the
            ' LineData enums without a check, so values outside the enums pass through as unnamed
            ' members.
            pptLine = pptShape.Line
            pptForeColor = pptLine.ForeColor

            With lineInfo
                .BeginArrowheadLength = CType(pptLine.BeginArrowheadLength, LineData.MsoArrowheadLength)
                .BeginArrowheadStyle = CType(pptLine.BeginArrowheadStyle, LineData.MsoArrowheadStyle)
                .BeginArrowheadWidth = CType(pptLine.BeginArrowheadWidth, LineData.MsoArrowheadWidth)
                .EndArrowheadLength = CType(pptLine.EndArrowheadLength, LineData.MsoArrowheadLength)
                .EndArrowheadStyle = CType(pptLine.EndArrowheadStyle, LineData.MsoArrowheadStyle)
                .EndArrowheadWidth = CType(pptLine.EndArrowheadWidth, LineData.MsoArrowheadWidth)
                .DashStyle = CType(pptLine.DashStyle, LineData.MsoLineDashStyle)
                .ForeColorRGB = pptForeColor.RGB
                .Pattern = CType(pptLine.Pattern, LineData.MsoPatternType)
                .Style = CType(pptLine.Style, LineData.MsoLineStyle)
                .Transparency = pptLine.Transparency
                .Visible = pptLine.Visible
                .Weight = pptLine.Weight
            End With
        Finally
            NAR(pptForeColor)
            NAR(pptLine)
        End Try
        Return lineInfo
    End Function

    Private Function getFillData(ByRef pptShape As Object) As FillData
        Dim fillInfo As New FillData
        Dim pptFill As Object = Nothing
        Dim pptForeColor As Object = Nothing
        Try
            ' This follows the same pattern for Fill: fore colour, transparency, fill type and
            ' visibility.
            pptFill = pptShape.Fill
            pptForeColor = pptFill.ForeColor

            With fillInfo

                .ForeColorRGB = pptForeColor.RGB
                .Transparency = pptFill.Transparency
                .Type = CType(pptFill.Type, FillData.MsoFillType)
                .Visible = pptFill.Visible
            End With
        Finally
            NAR(pptForeColor)
            NAR(pptFill)
        End Try
        Return fillInfo
    End Function

    Private Function getConnectorData(ByRef pptShape As Object) As ConnectorData
        Dim connectorInfo As New ConnectorData
        Dim pptConnectorFormat As Object = Nothing
        Dim pptBeginConnectedShape As Object = Nothing
        Dim pptEndConnectedShape As Object = Nothing
        Try
            pptConnectorFormat = pptShape.ConnectorFormat
            With connectorInfo
                .BeginConnected = pptConnectorFormat.BeginConnected
                ' A connected shape's name is read only for an end that is connected; an
                ' unconnected end leaves its name unset.
                If .BeginConnected Then
                    pptBeginConnectedShape = pptConnectorFormat.BeginConnectedShape
                    .BeginConnectedShapeName = pptBeginConnectedShape.Name
                End If
                .EndConnected = pptConnectorFormat.EndConnected
                If .EndConnected Then
                    pptEndConnectedShape = pptConnectorFormat.EndConnectedShape
                    .EndConnectedShapeName = pptEndConnectedShape.Name
                End If
                .Type = pptConnectorFormat.Type
            End With
        Finally
            NAR(pptBeginConnectedShape)
            NAR(pptEndConnectedShape)
            NAR(pptConnectorFormat)
        End Try
        Return connectorInfo
    End Function

    Private Function getAdjustmentsData(ByVal pptShape As Object) As AdjustmentsData
        Dim adjustments As New AdjustmentsData
        Dim wdAdjustments As Object = Nothing
        Try
            wdAdjustments = pptShape.Adjustments
            Dim index As Integer
            ' Up to eight adjustment values are read, stopping at the first index that throws.
            ' Example: with four adjustments, index 5 fails and Count is 4. If all eight read, the
            ' loop ends at index 9 and Count is 8.
            For index = 1 To 8
                Try
                    adjustments.Item(index) = wdAdjustments.Item(index)
                Catch
                    Exit For
                End Try
            Next
            adjustments.Count = index - 1
        Finally
            NAR(wdAdjustments)
        End Try
        Return adjustments
    End Function
    Private Function getCalloutControlHandles(data As AutoShapeData) As CalloutControlHandles
        Dim controlHandles As New CalloutControlHandles
        ' Adjustments are taken as X,Y pairs from the end backwards, only when there are at least
        ' two and the count is even. Example: Count 4 adds (Item 3, Item 4), then (Item 1, Item
        ' 2); Count 3 adds none.
        If data.AdjustmentsData.Count >= 2 AndAlso data.AdjustmentsData.Count Mod 2 = 0 Then
            For index As Integer = data.AdjustmentsData.Count To 1 Step -2
                Dim controlHandle As New CalloutControlHandle
                controlHandle.X = data.AdjustmentsData.Item(index - 1)
                controlHandle.Y = data.AdjustmentsData.Item(index)
                controlHandles.Add(controlHandle)
            Next
        End If
        Return controlHandles
    End Function
    Private Sub recalcCalloutPosition(data As AutoShapeData, rect As Drawing.Rectangle, ByRef wdShape As Object)
        ' xmin ends as the largest handle X above 1, and xcenter as the smallest handle X below 0.
        ' Because of the ElseIf, a handle updates at most one of them. Y works the same way.
        Dim xmin As Double = 1.0
        Dim xcenter As Double = 0.0
        Dim ymin As Double = 1.0
        Dim ycenter As Double = 0.0

        Dim controlHandle As CalloutControlHandle
        For Each controlHandle In data.CalloutControlHandles
            If controlHandle.X > xmin Then
                xmin = controlHandle.X
            ElseIf controlHandle.X < xcenter Then
                xcenter = controlHandle.X
            End If

            If controlHandle.Y > ymin Then
                ymin = controlHandle.Y
            ElseIf controlHandle.Y < ycenter Then
                ycenter = controlHandle.Y
            End If
        Next

        ' The top-left becomes the rectangle's centre minus the midpoint of that extent times the
        ' size. Example: rect X 100, Width 80, shape Width 60, one handle X of -0.5: (1 - 0.5) / 2
        ' = 0.25, so PinX = 140 - 15 = 125. With all handles inside 0 to 1 the factor is 0.5, the
        ' same as centring.
        data.PinX = rect.X + rect.Width * 0.5 - (((xmin + xcenter) * 0.5) * data.Width)
        data.PinY = rect.Y + rect.Height * 0.5 - (((ymin + ycenter) * 0.5) * data.Height)

    End Sub


    Private Function getPageNoFromPageName(ByVal pageName As String) As Integer
        Try
            ' This reverses GetPageNames by removing the kind name and a space, then converting
            ' the rest to an integer. A name that does not reduce to a number throws.
            Return CInt(pageName.Replace(My.Resources.WordFileEditor_GetRangeKindName_RangeKindName & " ", ""))
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Public Function GetPageNames() As String()
        If mWdPages Is Nothing Then
            Return Nothing
        End If
        ' There is one 0-based entry per page, named with N counting from 1 so it matches
        ' mWdPages.Item numbering. Nothing is returned when no page collection is set.
        Dim pageNames(CType((mWdPages.Count - 1), Integer)) As String
        For index As Integer = 1 To mWdPages.Count
            pageNames(index - 1) = My.Resources.WordFileEditor_GetRangeKindName_RangeKindName & " " & index
        Next
        Return pageNames
    End Function
#End Region

#Region "ページ設定取得"

    Public Function GetPageSetupData(ByVal rangeName As String) As IPageSetupData Implements IFileEditor.GetPageSetupData
        Dim wdRectangles As Object = Nothing
        Dim wdRectangle As Object = Nothing
        Dim wdPage As Object = Nothing
        Dim wdRange As Object = Nothing
        Dim wdPageSetup As Object = Nothing
        Dim pageSetupData As New WordPageSetupData

        Try
            Dim pageNum As Integer = getPageNoFromPageName(rangeName)
            wdPage = mWdPages.Item(pageNum)
            If wdPage Is Nothing Then
                Throw New Exception(String.Format(My.Resources.WordFileEditor_GetPageSetupData_ErrNotFoundPage, rangeName))
            End If
            wdRectangles = wdPage.Rectangles
            ' The page setup of the first rectangle whose range yields one is used, and later
            ' rectangles are not read. Errors are logged on the result instead of thrown, so a
            ' result is always returned.
            For Each wdRectangle In wdRectangles
                Try
                    Try
                        wdRange = wdRectangle.Range
                        wdPageSetup = wdRange.PageSetup
                        ' Orientation is read inside the inner Try, so a failure skips this
                        ' rectangle. The Finally releases the references before Continue moves on.
                        pageSetupData.Orientation = wdPageSetup.Orientation
                    Catch
                        ' 開いていないwordファイルがあると例外が発生するので無視する
                        Continue For
                    End Try
                    pageSetupData.PaperSize = wdPageSetup.PaperSize
                    pageSetupData.PageWidth = wdPageSetup.PageWidth
                    pageSetupData.PageHeight = wdPageSetup.PageHeight

                    Exit For
                Finally
                    NAR(wdPageSetup)
                    NAR(wdRange)
                    NAR(wdRectangle)
                End Try
            Next
        Catch ex As Exception
            Dim log As New ConvertLog
            log.Kind = ConvertLog.LogKings._Error
            log.Message = My.Resources.WordFileEditor_GetPageSetupData_ErrCommon & ex.Message
            pageSetupData.ConvertLogs.Add(log)
        Finally
            NAR(wdRectangles)
            NAR(wdPage)
        End Try
        Return pageSetupData
    End Function

#End Region

#Region "テーマフォント取得"

    ' テーマフォント
    Private mHeadFontNameAscii As String
    ''' <summary>
    ''' getThemeFont sets this field and getCharacterData reads it. It is Nothing until getThemeFont
    ''' has run.
    ''' </summary>
    Private mBodyFontNameAscii As String

    Private Sub getThemeFont()
        Dim wdDocumentTheme As Object = Nothing
        Dim wdThemeFontScheme As Object = Nothing
        Dim wdFontSchemes As Object = Nothing
        Dim wdFontScheme As Object = Nothing

        Try
            wdDocumentTheme = mWdDocument.DocumentTheme
            wdThemeFontScheme = wdDocumentTheme.ThemeFontScheme
            Try
                ' Head fonts come from the theme's major font scheme and body fonts from its minor
                ' scheme, each taken from Item(1).
                wdFontSchemes = wdThemeFontScheme.MajorFont
                wdFontScheme = wdFontSchemes.Item(1)
                mHeadFontNameAscii = wdFontScheme.Name
            Finally
                NAR(wdFontScheme)
                NAR(wdFontSchemes)
            End Try
            Try
                wdFontSchemes = wdThemeFontScheme.Minorfont
                wdFontScheme = wdFontSchemes.Item(1)
                mBodyFontNameAscii = wdFontScheme.Name
            Finally
                NAR(wdFontScheme)
                NAR(wdFontSchemes)
            End Try

        Finally
            NAR(wdThemeFontScheme)
            NAR(wdDocumentTheme)
        End Try
    End Sub

#End Region

#Region "Word色処理"

    ''' <summary>
    ''' 指定された色をRGBに変換する
    ''' </summary>
    ''' <param name="ColourToTest">対象色</param>
    ''' <returns>R*65536+G*256+B のバイナリ数</returns>
    Private Function QueryColour(ByVal ColourToTest As Integer) As ColourDetails
        ' 色種別を取得 -- ( Basic Colours は直接RGB色コード、その他はテーマカラー等 )

        ' と、見せかけて実は4誤記種別に分かれている(補色とか)
        ' 種別の組合せ判定が複雑なので、敢えて8桁の16進表記を使う

        ' 文字列変換で先頭桁に0が入らないため
        Dim StrH As String = "0000000" + Convert.ToString(ColourToTest, 16)
        ' Padding with seven zeros and keeping the last eight characters gives a fixed eight-digit
        ' hex string. Example: 255 prints as "ff", is cut to "000000ff", has type byte 00, and
        ' stays plain RGB 255.
        StrH = StrH.Substring(StrH.Length - 8)  ' 1桁目はかならず0なので無視
        ' 第1~2桁目が色種別
        Dim colourTypeValue As Byte = ("&H" + StrH.Substring(0, 2))

        ' 自動色の場合、色番号はレジストリの SystemDefault の値が使われる
        ' 今回は (恐らく) Black or White が格納されると思われる
        Dim RetVal As ColourDetails

        Select Case colourTypeValue
            Case ColourType.ColourTypeRGB
                ' 通常のRGB
                RetVal.ColourType = ColourType.ColourTypeRGB
                RetVal.RGB = ColourToTest
            ' Example: wdColorAutomatic, -16777216, prints as "ff000000". Type FF is automatic,
            ' and the remaining six digits give RGB 0.
            Case ColourType.ColourTypeAutomatic
                ' 自動色
                RetVal.ColourType = ColourType.ColourTypeAutomatic
                RetVal.RGB = Convert.ToInt32(StrH.Substring(2), 16)
            Case ColourType.ColourTypeSystem
                ' システムカラー (色番号がBARF)
                RetVal.ColourType = ColourType.ColourTypeSystem
                RetVal.RGB = Convert.ToInt32(StrH.Substring(2), 16)
            ' Type bytes D0 through DF are theme colours, handed to QueryThemeColor together with
            ' the full hex string.
            Case ColourType.ColourTypeThemeLow To ColourType.ColourTypeThemeHigh
                ' テーマカラー (?)
                RetVal = QueryThemeColor(colourTypeValue, StrH)
            ' An unknown kind returns only its type, and RGB stays 0.
            Case Else
                ' その他。今後発見された場合に順次追加する
                RetVal.ColourType = colourTypeValue
        End Select
        Return RetVal
    End Function

    ''' <summary>
    ''' テーマカラーを調べる
    ''' </summary>
    ''' <param name="ColourTypeByte">色種別</param>
    ''' <param name="ColourToTestHex">色の8桁16進数表現</param>
    ''' <returns>R*65536+G*256+B のバイナリ数</returns>
    Private Function QueryThemeColor(ByVal ColourTypeByte As Byte, ByVal ColourToTestHex As String) As ColourDetails
        ' テーマカラー・色合い・輝度を個別に取得
        ' テーマカラー毎に設定された色から、誤記された色合い・輝度を適用する

        ' 色合い
        Dim TintAndShade As Byte = ("&H" + ColourToTestHex.Substring(6, 2))
        ' 輝度
        Dim Lumin As Byte = ("&H" + ColourToTestHex.Substring(4, 2))

        ' Hex digits 5 and 6 hold the luminance byte and digits 7 and 8 the tint byte. The type
        ' byte's high four bits give the kind and its low four bits the theme index.
        Dim RetVal As ColourDetails
        ' テーマカラー種別
        RetVal.ColourType = ColourTypeByte And &HF0
        ' テーマカラーインデックス
        RetVal.ThemeColorIndex = ColourTypeByte And &HF
        ' A luminance byte other than FF gives a negative TintAndShade. Example: BF (191) gives
        ' round(-1 + 191/255, 2) = -0.25.
        If Lumin <> &HFF Then
            ' 輝度が255(FF) の時はデフォルトのまま
            ' 色合い・輝度共にBarfで記録され、toShadeの絶対値 * 輝度-1 として表される
            ' 値は -1 ~ 0 (暗くする)
            RetVal.TintAndShade = Math.Round(-1.0 + (Lumin / 255.0), 2)
        End If
        ' A tint byte other than FF gives a positive value, which overrides any luminance value
        ' set just above. Example: 66 (102) gives round(1 - 102/255, 2) = 0.6.
        If TintAndShade <> &HFF Then
            ' 色合いが255(FF) の時は適用無し
            ' toтintの絶対値 * (255-輝度)-1 として表される
            ' 値は 0 ~ 1 (明るくする)
            RetVal.TintAndShade = Math.Round(1.0 - (TintAndShade / 255.0), 2)
        End If
        ' Example: type byte D4 gives kind D0 and index 4, wdThemeColorAccent1, so GetRGB reads
        ' the theme's Accent1 colour.
        RetVal.RGB = GetRGB(RetVal.ThemeColorIndex, RetVal.TintAndShade)

        ' 一旦ここまで
        Return RetVal
    End Function


    ''' <summary>
    ''' テーマカラーをB*65536+G*256+R の順でRGB変換する
    ''' </summary>
    ''' <param name="ThemeColorIndex">参照するテーマカラーID</param>
    ''' <param name="TintAndShade">色合い・輝度</param>
    ''' <returns>B*65536+G*256+R のバイナリ</returns>
    ' 硬い色なのでフリーフォームのみ適用
    Private Function GetRGB(ByVal ThemeColorIndex As wdThemeColorIndex, ByVal TintAndShade As Double) As String
        Dim RetVal As String

        Dim HSL As HSL
        Dim RGB As Integer
        ' The Word theme index is mapped to the scheme index, that colour is read from the
        ' document theme, and only its lightness is changed.
        Dim Type = convertWdThemeColorToMsoThemeColor(ThemeColorIndex)

        Dim ThemeColorSchemeFromDoc = mWdDocument.DocumentTheme.ThemeColorScheme


        RGB = ThemeColorSchemeFromDoc.Colors(Type).RGB

        HSL = RGBtoHSL(RGB)
        ' CInt(True) is -1, so the Abs term is 1 for a positive value and 0 otherwise. Example: L
        ' 0.5 with -0.25 gives 0.375; L 0.5 with 0.6 gives 0.2 + 0.6 = 0.8; 0 keeps L.
        HSL.L = HSL.L * (1 - Math.Abs(TintAndShade)) + Math.Abs(CInt(TintAndShade > 0)) * Math.Abs(TintAndShade)
        RetVal = HSLtoRGB(HSL)

        ' The Integer from HSLtoRGB is returned as a String, and the assignment in QueryThemeColor
        ' converts it back to Integer.
        Return RetVal
    End Function

    Private Function convertWdThemeColorToMsoThemeColor(themeColorIndex As wdThemeColorIndex) As MsoThemeColorSchemeIndex

        ' The background and text slots map to the light and dark scheme slots, and any unlisted
        ' index falls back to msoThemeLight1.
        Select Case themeColorIndex
            Case wdThemeColorIndex.wdThemeColorMainDark1
                Return MsoThemeColorSchemeIndex.msoThemeDark1
            Case wdThemeColorIndex.wdThemeColorMainLight1
                Return MsoThemeColorSchemeIndex.msoThemeLight1
            Case wdThemeColorIndex.wdThemeColorMainDark2
                Return MsoThemeColorSchemeIndex.msoThemeDark2
            Case wdThemeColorIndex.wdThemeColorMainLight2
                Return MsoThemeColorSchemeIndex.msoThemeLight2
            Case wdThemeColorIndex.wdThemeColorAccent1
                Return MsoThemeColorSchemeIndex.msoThemeAccent1
            Case wdThemeColorIndex.wdThemeColorAccent2
                Return MsoThemeColorSchemeIndex.msoThemeAccent2
            Case wdThemeColorIndex.wdThemeColorAccent3
                Return MsoThemeColorSchemeIndex.msoThemeAccent3
            Case wdThemeColorIndex.wdThemeColorAccent4
                Return MsoThemeColorSchemeIndex.msoThemeAccent4
            Case wdThemeColorIndex.wdThemeColorAccent5
                Return MsoThemeColorSchemeIndex.msoThemeAccent5
            Case wdThemeColorIndex.wdThemeColorAccent6
                Return MsoThemeColorSchemeIndex.msoThemeAccent6
            Case wdThemeColorIndex.wdThemeColorHyperlink
                Return MsoThemeColorSchemeIndex.msoThemeHyperlink
            Case wdThemeColorIndex.wdThemeColorFollowedHyperlink
                Return MsoThemeColorSchemeIndex.msoThemeFollowedHyperlink
            Case wdThemeColorIndex.wdThemeColorBackground1
                Return MsoThemeColorSchemeIndex.msoThemeLight1
            Case wdThemeColorIndex.wdThemeColorText1
                Return MsoThemeColorSchemeIndex.msoThemeDark1
            Case wdThemeColorIndex.wdThemeColorBackground2
                Return MsoThemeColorSchemeIndex.msoThemeLight2
            Case wdThemeColorIndex.wdThemeColorText2
                Return MsoThemeColorSchemeIndex.msoThemeDark2
            Case Else
                Return MsoThemeColorSchemeIndex.msoThemeLight1
        End Select

    End Function

    ''' <summary>
    ''' B*65536+G*256+R の色をHSLに変換する
    ''' </summary>
    Private Function RGBtoHSL(ByVal RGB As Integer) As HSL
        Dim blue As Double, green As Double
        Dim StrH As String = "0000000" + Convert.ToString(RGB, 16)
        StrH = StrH.Substring(StrH.Length - 8)
        ' The integer is read with red in the lowest byte and blue in the third, each channel
        ' scaled to 0 to 1. Example: 255 gives red 1, green 0 and blue 0.
        Dim red As Double = CDbl("&H" + StrH.Substring(6, 2)) / 255.0
        green = CDbl("&H" + StrH.Substring(4, 2)) / 255.0
        blue = CDbl("&H" + StrH.Substring(2, 2)) / 255.0

        Dim delta As Double
        Dim maxValue As Double = red
        If green > maxValue Then
            maxValue = green
        End If
        If blue > maxValue Then
            maxValue = blue
        End If
        Dim minValue As Double = red
        If green < minValue Then
            minValue = green
        End If
        If blue < minValue Then
            minValue = blue
        End If
        delta = maxValue - minValue

        Dim result As HSL
        result.L = (maxValue + minValue) / 2
        If delta = 0 Then
            result.S = 0
            result.H = 0
        Else
            Select Case maxValue
                Case red
                    ' (blue > green) is -1 when True, so subtracting it adds 1 and keeps a
                    ' negative red-based hue within 0 to 1.
                    result.H = (1 / 6) * (green - blue) / delta - (blue > green)
                Case green
                    result.H = (1 / 6) * (blue - red) / delta + (1 / 3)
                Case blue
                    result.H = (1 / 6) * (red - green) / delta + (2 / 3)
            End Select
            ' Example: pure red has max 1, min 0, L 0.5 and delta 1. L is not below 0.5, so S = 1
            ' / (2 - 1) = 1, and H is 0.
            Select Case result.L
                Case Is < 0.5
                    result.S = delta / (2 * result.L)
                Case Else
                    result.S = delta / (2 - 2 * result.L)
            End Select
        End If
        Return result
    End Function

    ''' <summary>
    ''' HSLを B*65536+G*256+R の色に変換する
    ''' </summary>
    Private Function HSLtoRGB(ByVal hslValue As HSL) As Integer
        Dim blue As Double, green As Double
        Dim hexBlue As String, hexGreen As String, hexRed As String
        Dim result As Integer
        Dim red As Double
        ' Zero saturation gives a grey, with every channel equal to L.
        If hslValue.S = 0 Then
            red = hslValue.L
            green = hslValue.L
            blue = hslValue.L
        Else
            Dim temp2 As Double, temp1 As Double
            Select Case hslValue.L
                Case Is < 0.5
                    temp2 = hslValue.L * (1 + hslValue.S)
                Case Else
                    temp2 = hslValue.L + hslValue.S - hslValue.L * hslValue.S
            End Select
            temp1 = 2 * hslValue.L - temp2
            ' Red uses H + 1/3 and blue uses H - 1/3, and the comparisons wrap both into 0 to 1.
            ' Example: H 0, S 1, L 0.5 give temp2 1 and temp1 0. Red at 1/3 gives 1, green at 0
            ' gives 0, and blue at 2/3 gives 0.
            If hslValue.H > (2 / 3) Then
                red = H2C(temp2, temp1, hslValue.H - (2 / 3))
            Else
                red = H2C(temp2, temp1, hslValue.H + (1 / 3))
            End If
            green = H2C(temp2, temp1, hslValue.H)
            If hslValue.H < (1 / 3) Then
                blue = H2C(temp2, temp1, hslValue.H + (2 / 3))
            Else
                blue = H2C(temp2, temp1, hslValue.H - (1 / 3))
            End If
        End If
        ' Each channel is rounded to 0 to 255, prefixed with "0" and cut to two hex digits, then
        ' packed as blue, green, red. Example: red 255 with the others 0 gives "&H000000ff", which
        ' is 255.
        hexBlue = "0" + Convert.ToString(CInt(Math.Round(blue * 255)), 16)
        hexGreen = "0" + Convert.ToString(CInt(Math.Round(green * 255)), 16)
        hexRed = "0" + Convert.ToString(CInt(Math.Round(red * 255)), 16)
        result = CInt("&H00" & hexBlue.Substring(hexBlue.Length - 2) & hexGreen.Substring(hexGreen.Length - 2) & hexRed.Substring(hexRed.Length - 2))
        Return result
    End Function

    ''' <summary>
    ''' 色相から色成分を求める
    ''' </summary>
    Private Function H2C(ByVal X As Double, ByVal Y As Double, ByVal HC As Double) As Double
        ' H2C is a piecewise ramp: it rises from Y to X below 1/6, stays at X up to 1/2, falls
        ' back to Y by 2/3, and stays at Y beyond that.
        Select Case HC
            Case Is < (1 / 6)
                H2C = Y + (X - Y) * 6 * HC
            Case Is < 0.5
                H2C = X
            Case Is < (2 / 3)
                H2C = Y + (X - Y) * ((2 / 3) - HC) * 6
            Case Else
                H2C = Y
        End Select
    End Function


    Private Class wdShapeInfo
        Public wdShape As Object
        Public wdInlineShape As Object
        Public isInlineShape As Boolean
        Public rect As Rectangle
        Public inlineIndex As Integer
        Public data As AutoShapeData


    End Class
#End Region

#Region "列挙体（Word）"
    '' インラインシェイプの種類
    '    参考：https://msdn.microsoft.com/ja-jp/library/office/ff839980(v=office.14).aspx
    Public Enum wdInlineShapeType As Integer
        ''' <summary>
        ''' getInlineShapeData compares these values with the integer from an inline shape's Type.
        ''' </summary>
        wdInlineShapeChart = 12
        wdInlineShapeDiagram = 13
        wdInlineShapeEmbeddedOLEObject = 1
        wdInlineShapeHorizontalLine = 6
        wdInlineShapeLinkedOLEObject = 2
        wdInlineShapeLinkedPicture = 4
        wdInlineShapeLinkedPictureHorizontalLine = 8
        wdInlineShapeLockedCanvas = 14
        wdInlineShapeOLEControlObject = 5
        wdInlineShapeOWSAnchor = 11
        wdInlineShapePicture = 3
        wdInlineShapePictureBullet = 9
        wdInlineShapePictureHorizontalLine = 7
        wdInlineShapeScriptAnchor = 10
        wdInlineShapeSmartArt = 15
    End Enum

    Public Enum wdRectangleType As Integer
        ''' <summary>
        ''' These are matched against each page rectangle's RectangleType. The passes in
        ''' ConvertAutoShapes handle only wdShapeRectangle and wdTextRectangle.
        ''' </summary>
        wdLineBetweenColumnRectangle = 5
        wdMarkupRectangle = 2
        wdMarkupRectangleButton = 3
        wdPageBorderRectangle = 4
        wdSelection = 6
        wdShapeRectangle = 1
        wdSystem = 7
        wdTextRectangle = 0
    End Enum

    Public Enum wdShapePosition As Integer
        wdShapeBottom = -999997
        wdShapeCenter = -999995
        wdShapeInside = -999994
        wdShapeLeft = -999998
        wdShapeOutside = -999993
        wdShapeRight = -999996
        wdShapeTop = -999999
    End Enum

    Public Enum wdUnderline As Integer
        ''' <summary>
        ''' convertUnderline compares these values with the integer from a Word font's Underline.
        ''' </summary>
        wdUnderlineDash = 7
        wdUnderlineDashHeavy = 23
        wdUnderlineDashLong = 39
        wdUnderlineDashLongHeavy = 55
        wdUnderlineDotDash = 9
        wdUnderlineDotDashHeavy = 25
        wdUnderlineDotDotDash = 10
        wdUnderlineDotDotDashHeavy = 26
        wdUnderlineDotted = 4
        wdUnderlineDottedHeavy = 20
        wdUnderlineDouble = 3
        wdUnderlineNone = 0
        wdUnderlineSingle = 1
        wdUnderlineThick = 6
        wdUnderlineWavy = 11
        wdUnderlineWavyDouble = 43
        wdUnderlineWavyHeavy = 27
        wdUnderlineWords = 2
    End Enum

    Public Enum wdWrapType As Integer
        wdWrapInline = 7
        wdWrapNone = 3
        wdWrapSquare = 0
        wdWrapThrough = 2
        wdWrapTight = 1
        wdWrapTopBottom = 4
    End Enum

    Public Enum wdColor As Integer
        wdColorAutomatic = -16777216
    End Enum
    Public Enum wdThemeColorIndex As Integer
        ''' <summary>
        ''' QueryThemeColor casts the low four bits of a theme colour's type byte to this enum.
        ''' </summary>
        wdThemeColorMainDark1 = 0
        wdThemeColorMainLight1 = 1
        wdThemeColorMainDark2 = 2
        wdThemeColorMainLight2 = 3
        wdThemeColorAccent1 = 4
        wdThemeColorAccent2 = 5
        wdThemeColorAccent3 = 6
        wdThemeColorAccent4 = 7
        wdThemeColorAccent5 = 8
        wdThemeColorAccent6 = 9
        wdThemeColorHyperlink = 10
        wdThemeColorFollowedHyperlink = 11
        wdThemeColorBackground1 = 12
        wdThemeColorText1 = 13
        wdThemeColorBackground2 = 14
        wdThemeColorText2 = 15
    End Enum

#End Region

    ''' <summary>
    ''' 色の特定情報を格納し返すための構造体
    ''' </summary>
    ''' <remarks></remarks>
    Private Structure ColourDetails
        ''' <summary>色種別</summary>
        Public ColourType As ColourType
        ''' <summary>テーマカラー</summary>
        Public ThemeColorIndex As wdThemeColorIndex
        ''' <summary>色合い・輝度</summary>
        Public TintAndShade As Double
        ''' <summary>参照色の実際の計算対象RGB</summary>
        Public RGB As Integer

    End Structure

    ' 各色変換はチョット長いのでテーブルに格納する
    Private Structure HSL
        Public H As Double ' 0 <= h <= 1
        Public S As Double ' 0 <= s <= 1
        Public L As Double ' 0 <= l <= 1
    End Structure
End Class
