Imports Visio = Microsoft.Office.Interop.Visio

''' <summary>
''' Holds a word-processor page setup (orientation, paper size, page width and height) and
''' writes it into a Visio page's ShapeSheet through ConvertToVisioPage. A paper size that
''' cannot be mapped does not raise an error; it adds a warning to ConvertLogs instead.
''' </summary>
Public Class WordPageSetupData
    Implements IPageSetupData

#Region "WdOrientation"
    ''' <summary>
    ''' ConvertToVisioPage handles only these two members. Any other value falls through its
    ''' orientation Select and leaves PrintPageOrientation untouched.
    ''' </summary>
    Public Enum WdOrientation

        wdOrientLandscape = 1

        wdOrientPortrait = 0
    End Enum
#End Region

    Private mOrientation As WdOrientation
    Public Property Orientation() As WdOrientation
        Get
            Return mOrientation
        End Get
        Set(ByVal Value As WdOrientation)
            mOrientation = Value
        End Set
    End Property

#Region "WdPaperSize"
    ''' <summary>
    ''' convertWdPaperSizeToVisPaperSize switches on these numeric values. Only A3, A4, A5, B4,
    ''' B5, Folio, Legal, Letter, Note and the C, D and E sheets have a mapping. Every other
    ''' member, wdPaperCustom included, leads to a warning log entry.
    ''' </summary>
    Public Enum WdPaperSize

        wdPaper10x14 = 0

        wdPaper11x17 = 1

        wdPaperA3 = 6

        wdPaperA4 = 7

        wdPaperA4Small = 8

        wdPaperA5 = 9

        wdPaperB4 = 10

        wdPaperB5 = 11

        wdPaperCSheet = 12

        wdPaperCustom = 41

        wdPaperDSheet = 13

        wdPaperEnvelope10 = 25

        wdPaperEnvelope11 = 26

        wdPaperEnvelope12 = 27

        wdPaperEnvelope14 = 28

        wdPaperEnvelope9 = 24

        wdPaperEnvelopeB4 = 29

        wdPaperEnvelopeB5 = 30

        wdPaperEnvelopeB6 = 31

        wdPaperEnvelopeC3 = 32

        wdPaperEnvelopeC4 = 33

        wdPaperEnvelopeC5 = 34

        wdPaperEnvelopeC6 = 35

        wdPaperEnvelopeC65 = 36

        wdPaperEnvelopeDL = 37

        wdPaperEnvelopeItaly = 38

        wdPaperEnvelopeMonarch = 39

        wdPaperEnvelopePersonal = 40

        wdPaperESheet = 14

        wdPaperExecutive = 5

        wdPaperFanfoldLegalGerman = 15

        wdPaperFanfoldStdGerman = 16

        wdPaperFanfoldUS = 17

        wdPaperFolio = 18

        wdPaperLedger = 19

        wdPaperLegal = 4

        wdPaperLetter = 2

        wdPaperLetterSmall = 3

        wdPaperNote = 20

        wdPaperQuarto = 21

        wdPaperStatement = 22

        wdPaperTabloid = 23
    End Enum
#End Region

    Private mPaperSize As WdPaperSize
    Public Property PaperSize() As WdPaperSize
        Get
            Return mPaperSize
        End Get
        Set(ByVal Value As WdPaperSize)
            mPaperSize = Value
        End Set
    End Property

    ''' <summary>
    ''' Width and height are in points, and ConvertToVisioPage multiplies them by 0.352778 to
    ''' get millimetres. A width of zero or less, which is the default, skips both the
    ''' orientation step and the size step.
    ''' </summary>
    Private mPageWidth As Single
    Public Property PageWidth() As Single
        Get
            Return mPageWidth
        End Get
        Set(ByVal Value As Single)
            mPageWidth = Value
        End Set
    End Property

    Private mPageHeight As Single
    Public Property PageHeight() As Single
        Get
            Return mPageHeight
        End Get
        Set(ByVal Value As Single)
            mPageHeight = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty collection owned by this instance, and warnings accumulate across
    ''' calls. Converting the same unmapped paper size twice therefore adds two entries. The
    ''' collection must not be Nothing when that warning path runs.
    ''' </summary>
    Private mConvertLogs As New ConvertLogs
    Public Property ConvertLogs() As ConvertLogs Implements IPageSetupData.ConvertLogs
        Get
            Return mConvertLogs
        End Get
        Set(ByVal Value As ConvertLogs)
            mConvertLogs = Value
        End Set
    End Property

    ''' <summary>
    ''' Writes the paper kind first, then orientation and size, then DrawingSizeType and OnPage.
    ''' The first and last steps both branch on the same vispapersize result, so an unmapped
    ''' size gets both the warning and the OnPage TRUE branch with PagesX and PagesY pinned to
    ''' 1.
    ''' </summary>
    Public Sub ConvertToVisioPage(page As Visio.Page) Implements IPageSetupData.ConvertToVisioPage
        Dim pagesheet = page.PageSheet

        Dim vispapersize = convertWdPaperSizeToVisPaperSize(mPaperSize)
        ' A result of -1 means the converter found no mapping. In that case PaperKind keeps
        ' its current value; the Force variant of the write is used only when a mapping
        ' exists.
        If vispapersize > 0 Then
            pagesheet.Cells("PaperKind").ResultIUForce = vispapersize
        Else
            Dim log As New ConvertLog
            log.Kind = ConvertLog.LogKings.Warning
            log.Message = My.Resources.PowerPontPageSetupData_ConvertToVisioPage_ErrNotFoundPaperSize
            mConvertLogs.Add(log)
        End If

        ' Example: an A4 portrait setup of 595.3 by 841.9 points gives 595.3 × 0.352778 ≈
        ' 210.01 and 841.9 × 0.352778 ≈ 297.01. These round to 210 and 297 millimetres.
        ' Math.Round rounds to whole millimetres, with ties going to the even number.
        If PageWidth > 0 Then

            Select Case Me.mOrientation
                Case WordPageSetupData.WdOrientation.wdOrientLandscape
                    pagesheet.Cells("PrintPageOrientation").ResultIUForce = 2
                Case WordPageSetupData.WdOrientation.wdOrientPortrait
                    pagesheet.Cells("PrintPageOrientation").ResultIUForce = 1
            End Select

            'ページ幅
            pagesheet.Cells("PageWidth").Result(Visio.VisUnitCodes.visMillimeters) = _
                 Math.Round(PageWidth * 0.352778)

            'ページ高さ
            pagesheet.Cells("PageHeight").Result(Visio.VisUnitCodes.visMillimeters) = _
                 Math.Round(PageHeight * 0.352778)

        End If

        pagesheet.Cells("DrawingSizeType").ResultIUForce = 0

        If vispapersize > 0 Then
            pagesheet.Cells("OnPage").FormulaForce = "FALSE"
        Else
            pagesheet.Cells("OnPage").FormulaForce = "TRUE"
            pagesheet.Cells("PagesX").ResultIUForce = 1
            pagesheet.Cells("PagesY").ResultIUForce = 1
        End If

    End Sub

    ''' <summary>
    ''' Maps a paper size to the integer written into PaperKind; for example, wdPaperA4 returns
    ''' 9. Every unlisted member returns -1, which the caller treats as "not found" because it
    ''' tests for values above zero.
    ''' </summary>
    Private Function convertWdPaperSizeToVisPaperSize(wordPaperSize As WdPaperSize) As Integer
        Select Case wordPaperSize

            Case WdPaperSize.wdPaperA3

                Return 8

            Case WdPaperSize.wdPaperA4

                Return 9

            Case WdPaperSize.wdPaperA5

                Return 11

            Case WdPaperSize.wdPaperB4

                Return 12

            Case WdPaperSize.wdPaperB5

                Return 13

            Case WdPaperSize.wdPaperFolio

                Return 14

            Case WdPaperSize.wdPaperLegal

                Return 5

            Case WdPaperSize.wdPaperLetter

                Return 1

            Case WdPaperSize.wdPaperNote

                Return 18

            Case WdPaperSize.wdPaperCSheet

                Return 24

            Case WdPaperSize.wdPaperDSheet

                Return 25

            Case WdPaperSize.wdPaperESheet

                Return 26

            Case Else
                Return -1
        End Select


    End Function

End Class
