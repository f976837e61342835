''' --------------------------------------------------
''' <summary>
''' PowerPoint の書式設定データ
''' </summary>
''' --------------------------------------------------
Public Class PowerPontPageSetupData
    Implements IPageSetupData

    ' メンバー変数の宣言
    Private mOrientation As MsoOrientation
    ''' <summary>
    ''' Starts at 0, which matches no PpSlideSizeType member, so an unset size goes through Case
    ''' Else, gets -1 and only logs a warning.
    ''' </summary>
    Private mSlideSize As PpSlideSizeType
    ''' <summary>
    ''' Taken as points: ConvertToVisioPage multiplies it by 0.352778 (25.4 mm / 72) to write the
    ''' Visio page width in millimetres.
    ''' </summary>
    Private mSlideWidth As Double
    Private mSlideHeight As Double
    ''' <summary>
    ''' Created with the instance, so ConvertToVisioPage can add warnings without a null check
    ''' unless the setter is given Nothing.
    ''' </summary>
    Private mConvertLogs As New ConvertLogs

    ' プロパティの宣言
    ' mOrientation
    Public Property Orientation() As MsoOrientation
        Get
            Return Me.mOrientation
        End Get
        Set(ByVal value As MsoOrientation)
            ' Only horizontal and vertical change the Visio print orientation. Mixed, or the
            ' default 0, leaves it as it was.
            Me.mOrientation = value
        End Set
    End Property
    'mSlideSize
    Public Property SlideSize() As PpSlideSizeType
        Get
            Return Me.mSlideSize
        End Get
        Set(ByVal value As PpSlideSizeType)
            Me.mSlideSize = value
        End Set
    End Property
    ' mSlideWidth
    Public Property SlideWidth() As Double
        Get
            Return Me.mSlideWidth
        End Get
        Set(ByVal value As Double)
            Me.mSlideWidth = value
        End Set
    End Property
    ' mSlideHeight
    Public Property SlideHeight() As Double
        Get
            Return Me.mSlideHeight
        End Get
        Set(ByVal value As Double)
            Me.mSlideHeight = value
        End Set
    End Property
    ' mConvertLogs
    Public Property ConvertLogs() As ConvertLogs Implements IPageSetupData.ConvertLogs
        Get
            ' Callers read the warnings collected by ConvertToVisioPage through this property,
            ' which is declared by IPageSetupData.
            Return Me.mConvertLogs
        End Get
        Set(ByVal value As ConvertLogs)
            ' Replacing the collection means later warnings go to the new one, and the entries in
            ' the old one are no longer reachable here.
            Me.mConvertLogs = value
        End Set
    End Property

    ''' --------------------------------------------------
    ''' <summary>
    ''' Visio のページに変換
    ''' </summary>
    ''' <param name="page">Visio ページ</param>
    ''' --------------------------------------------------
    Public Sub ConvertToVisioPage(ByVal page As Microsoft.Office.Interop.Visio.Page) Implements IPageSetupData.ConvertToVisioPage
        ' Visio の印刷サイズの設定を行う
        Dim sheet As Microsoft.Office.Interop.Visio.Shape = page.PageSheet

        ' 用紙サイズ
        Dim pptPaperSize As Integer = Me.convertPptSlideSizeToPaperSize(Me.mSlideSize)
        ' Every PaperKind value the mapper returns is positive, so -1 is the only value that skips
        ' this. For example, A4 (3) maps to PaperKind.A4 and is written, while Custom (7) gives
        ' -1.
        If pptPaperSize > 0 Then
            ' The Force form writes the value even if the cell's formula is guarded, in Visio
            ' internal units.
            sheet.Cells("PaperKind").ResultIUForce = pptPaperSize
        Else
            ' 変換できなかった場合、印刷の書式設定を設定しない
            ' ログに変換できなかったPowerPointの用紙サイズを記録する
            Dim log As New ConvertLog
            log.Kind = ConvertLog.LogKings.Warning
            ' A fixed resource text. The paper kind cell is left untouched, but orientation and
            ' page size below are still written.
            log.Message = My.Resources.PowerPontPageSetupData_ConvertToVisioPage_ErrNotFoundPaperSize
            Me.mConvertLogs.Add(log)
        End If

        ' 印刷の向き
        Select Case mOrientation
            ' The numbers swap: Horizontal (1) becomes 2, landscape in Visio, and Vertical (2)
            ' becomes 1, portrait.
            Case MsoOrientation.msoOrientationHorizontal
                sheet.Cells("PrintPageOrientation").ResultIUForce = 2
            Case MsoOrientation.msoOrientationVertical
                sheet.Cells("PrintPageOrientation").ResultIUForce = 1
            ' No case matches a value of 0, so it is treated like Mixed.
            Case MsoOrientation.msoOrientationMixed
                ' 何も設定せず
        End Select

        ' スライドの印刷範囲
        sheet.Cells("PageWidth").Result(Microsoft.Office.Interop.Visio.VisUnitCodes.visMillimeters) = Math.Round(mSlideWidth * 0.352778)
        ' Both width and height are converted from points to millimetres and then rounded. For
        ' example, 720 * 0.352778 = 254.00 gives 254 mm, and 540 gives 190.5, which Math.Round
        ' rounds to even, 190.
        sheet.Cells("PageHeight").Result(Microsoft.Office.Interop.Visio.VisUnitCodes.visMillimeters) = Math.Round(mSlideHeight * 0.352778)

        ' ページに自動で合わせる
        sheet.Cells("OnPage").FormulaForce = "TRUE"
        ' ページの枚数（単一ページに設定）
        sheet.Cells("PagesX").ResultIUForce = 1
        ' Together with OnPage TRUE, one page across and one down fits the drawing onto a single
        ' sheet.
        sheet.Cells("PagesY").ResultIUForce = 1
    End Sub

    ''' --------------------------------------------------
    ''' <summary>
    ''' PowerPoint のスライドサイズから、Visio の用紙サイズへ変換する
    ''' </summary>
    ''' <param name="slideSize">PowerPoint のスライドサイズ</param>
    ''' <returns>Visio の用紙サイズ。変換できない場合は、-1を返す</returns>
    ''' --------------------------------------------------
    Private Function convertPptSlideSizeToPaperSize(ByVal slideSize As PpSlideSizeType) As Integer
        ' Returns a System.Drawing.Printing.PaperKind value widened to Integer, or -1 when no
        ' paper kind corresponds.
        Select Case slideSize
            Case PpSlideSizeType.ppSlideSize35MM
                Return -1
            Case PpSlideSizeType.ppSlideSizeA3Paper
                Return System.Drawing.Printing.PaperKind.A3
            Case PpSlideSizeType.ppSlideSizeA4Paper
                Return System.Drawing.Printing.PaperKind.A4
            ' The ISO and JIS variants of B4 and B5 collapse to the same PaperKind, so that
            ' distinction does not reach Visio.
            Case PpSlideSizeType.ppSlideSizeB4ISOPaper
                Return System.Drawing.Printing.PaperKind.B4
            Case PpSlideSizeType.ppSlideSizeB4JISPaper
                Return System.Drawing.Printing.PaperKind.B4
            Case PpSlideSizeType.ppSlideSizeB5ISOPaper
                Return System.Drawing.Printing.PaperKind.B5
            Case PpSlideSizeType.ppSlideSizeB5JISPaper
                Return System.Drawing.Printing.PaperKind.B5
            Case PpSlideSizeType.ppSlideSizeBanner
                Return -1
            Case PpSlideSizeType.ppSlideSizeCustom
                Return -1   ' ユーザー設定は-1
            Case PpSlideSizeType.ppSlideSizeHagakiCard
                Return System.Drawing.Printing.PaperKind.JapanesePostcard
            Case PpSlideSizeType.ppSlideSizeLedgerPaper
                Return System.Drawing.Printing.PaperKind.Ledger
            Case PpSlideSizeType.ppSlideSizeLetterPaper
                Return System.Drawing.Printing.PaperKind.Letter
            ' Screen, 35 mm, banner, overhead and custom sizes are not paper formats, so each
            ' falls back to -1 and a warning.
            Case PpSlideSizeType.ppSlideSizeOnScreen
                Return -1   ' 4:3はなし
            Case PpSlideSizeType.ppSlideSizeOverhead
                Return -1
            Case Else
                ' 未定義の値
                Return -1
        End Select
    End Function

#Region " enum定義 "
    ''' --------------------------------------------------
    ''' <summary>
    ''' 印刷の向き
    ''' </summary>
    ''' --------------------------------------------------
    Public Enum MsoOrientation
        ''' <summary>
        ''' 横
        ''' </summary>
        msoOrientationHorizontal = &H1
        ''' <summary>
        ''' 縦横混在
        ''' </summary>
        msoOrientationMixed = -2
        ''' <summary>
        ''' 縦
        ''' </summary>
        msoOrientationVertical = &H2
    End Enum

    ''' --------------------------------------------------
    ''' <summary>
    ''' スライドのサイズ種別
    ''' </summary>
    ''' --------------------------------------------------
    Public Enum PpSlideSizeType
        ''' <summary>
        ''' 35mmスライド
        ''' </summary>
        ppSlideSize35MM = 4
        ''' <summary>
        ''' A3 判および A3 横判用紙
        ''' </summary>
        ppSlideSizeA3Paper = 9
        ''' <summary>
        ''' A4 判用紙
        ''' </summary>
        ppSlideSizeA4Paper = 3
        ''' <summary>
        ''' ISO B4 用紙
        ''' </summary>
        ppSlideSizeB4ISOPaper = 10
        ''' <summary>
        ''' JIS B4 用紙
        ''' </summary>
        ppSlideSizeB4JISPaper = 12
        ''' <summary>
        ''' ISO B5 用紙
        ''' </summary>
        ppSlideSizeB5ISOPaper = 11
        ''' <summary>
        ''' JIS B5 用紙
        ''' </summary>
        ppSlideSizeB5JISPaper = 13
        ''' <summary>
        ''' タイトルスライド用ポスターサイズ
        ''' </summary>
        ppSlideSizeBanner = 6
        ''' <summary>
        ''' カスタム
        ''' </summary>
        ppSlideSizeCustom = 7
        ''' <summary>
        ''' Maps to PaperKind.JapanesePostcard in convertPptSlideSizeToPaperSize.
        ''' </summary>
        ppSlideSizeHagakiCard = 14
        ''' <summary>
        ''' 11” x 17” 用紙
        ''' </summary>
        ppSlideSizeLedgerPaper = 8
        ''' <summary>
        ''' レター用紙
        ''' </summary>
        ppSlideSizeLetterPaper = 2
        ''' <summary>
        ''' 画面表示
        ''' </summary>
        ppSlideSizeOnScreen = 1
        ''' <summary>
        ''' オーバーヘッド
        ''' </summary>
        ppSlideSizeOverhead = 5
    End Enum
#End Region
End Class
