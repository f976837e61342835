Public Class ExcelPageSetupData
    Implements IPageSetupData

#Region " Constant enumration "

    ''' <summary>
    ''' Orientation of page layout for the worksheet.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum XlOrientation
        ''' <summary>
        ''' Landspace layout
        ''' </summary>
        ''' <remarks></remarks>
        xlLandscape = 2
        ''' <summary>
        ''' Portrait layout
        ''' </summary>
        ''' <remarks></remarks>
        xlPortrait = 1
    End Enum

#End Region

#Region " Variables "

    ''' <summary>
    ''' Bottom margin, in points
    ''' </summary>
    ''' <remarks></remarks>
    Private mBottomMargin As Double

    ''' <summary>
    ''' Fit to pagesTall setting (1 print on single page; False don't set, then zoom setting)
    ''' </summary>
    ''' <remarks></remarks>
    Private mFitToPagesTall As Object

    ''' <summary>
    ''' gFit to pages wide setting (1 print on single page; False don't set, then zoom setting)
    ''' </summary>
    ''' <remarks></remarks>
    Private mFitToPagesWide As Object

    ''' <summary>
    ''' Left margin, in points
    ''' </summary>
    ''' <remarks></remarks>
    Private mLeftMargin As Double

    ''' <summary>
    ''' Page orientation
    ''' </summary>
    ''' <remarks></remarks>
    Private mOrientation As XlOrientation

    ''' <summary>
    ''' Paper size (visual portion only)
    ''' </summary>
    ''' <remarks></remarks>
    Private mPaperSize As Integer

    ''' <summary>
    ''' Right margin, in points
    ''' </summary>
    ''' <remarks></remarks>
    Private mRightMargin As Double

    ''' <summary>
    ''' Top margin, in points
    ''' </summary>
    ''' <remarks></remarks>
    Private mTopMargin As Double

    ''' <summary>
    ''' Page zoom setting, in percents
    ''' </summary>
    ''' <remarks></remarks>
    Private mZoom As Object

    ''' <summary>
    ''' Convert logs
    ''' </summary>
    ''' <remarks></remarks>
    Private mConvertLogs As ConvertLogs

#End Region

#Region " Constructor "

    ''' <summary>
    ''' constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' The log list is created up front so ConvertToVisioPage can append warnings without
        ' checking for Nothing; callers may replace it through ConvertLogs.
        Me.mConvertLogs = New ConvertLogs()
    End Sub

#End Region

#Region " Property "

    ''' <summary>
    ''' Bottom margin, in points
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property BottomMargin() As Double
        Get
            Return mBottomMargin
        End Get
        Set(ByVal value As Double)
            mBottomMargin = value
        End Set
    End Property

    ''' <summary>
    ''' Fit to pagesTall setting (1 print on single page; False don't set, then zoom setting)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property FitToPagesTall() As Object
        Get
            ' Holds either a Boolean or a page count; ConvertToVisioPage tells the two apart by
            ' runtime type, so a stored Boolean never counts as a number of pages, whatever its
            ' value.
            Return mFitToPagesTall
        End Get
        Set(ByVal value As Object)
            mFitToPagesTall = value
        End Set
    End Property

    ''' <summary>
    ''' gFit to pages wide setting (1 print on single page; False don't set, then zoom setting)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property FitToPagesWide() As Object
        Get
            Return mFitToPagesWide
        End Get
        Set(ByVal value As Object)
            mFitToPagesWide = value
        End Set
    End Property

    ''' <summary>
    ''' Left margin, in points
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property LeftMargin() As Double
        Get
            Return mLeftMargin
        End Get
        Set(ByVal value As Double)
            mLeftMargin = value
        End Set
    End Property

    ''' <summary>
    ''' Page orientation
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Orientation() As XlOrientation
        Get
            Return mOrientation
        End Get
        Set(ByVal value As XlOrientation)
            mOrientation = value
        End Set
    End Property

    ''' <summary>
    ''' Paper size (visual portion only)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property PaperSize() As Integer
        Get
            Return mPaperSize
        End Get
        Set(ByVal value As Integer)
            mPaperSize = value
        End Set
    End Property

    ''' <summary>
    ''' Right margin, in points
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property RightMargin() As Double
        Get
            Return mRightMargin
        End Get
        Set(ByVal value As Double)
            mRightMargin = value
        End Set
    End Property

    ''' <summary>
    ''' Top margin, in points
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TopMargin() As Double
        Get
            Return mTopMargin
        End Get
        Set(ByVal value As Double)
            mTopMargin = value
        End Set
    End Property

    ''' <summary>
    ''' Page zoom setting, in percents
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Zoom() As Object
        Get
            ' Holds either a Boolean or a percent value; it must not be Nothing when
            ' ConvertToVisioPage runs, because that method calls GetType on it.
            Return mZoom
        End Get
        Set(ByVal value As Object)
            mZoom = value
        End Set
    End Property

    ''' <summary>
    ''' Convert logs
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ConvertLogs() As ConvertLogs Implements IPageSetupData.ConvertLogs
        Get
            ' Replacing the collection leaves any warnings already added to the previous one
            ' behind in that object.
            Return Me.mConvertLogs
        End Get
        Set(ByVal value As ConvertLogs)
            Me.mConvertLogs = value
        End Set
    End Property

#End Region

#Region " Function "

    ''' <summary>
    ''' Convert to visio page
    ''' </summary>
    ''' <param name="page">visio page object</param>
    ''' <remarks></remarks>
    Public Sub ConvertToVisioPage(ByVal page As Microsoft.Office.Interop.Visio.Page) Implements IPageSetupData.ConvertToVisioPage
        ' Every setting is written to cells of the page's ShapeSheet; paper size and orientation
        ' are handled first because the page width and height below are derived from them.
        Dim shpPageSheet As Microsoft.Office.Interop.Visio.Shape
        shpPageSheet = page.PageSheet

        Dim pageWidth As Double
        Dim pageHeight As Double
        ' -1 marks a size not yet determined; both branches below overwrite it, so it never
        ' reaches the page cells.
        pageHeight = -1
        pageWidth = -1

        ' 용지 크기 설정
        shpPageSheet.Cells("PaperKind").ResultIUForce = Me.mPaperSize

        ' Nothing means the paper kind matched no known size and sends control to the fallback
        ' branch.
        Dim paper As System.Drawing.Printing.PaperSize = Me.getPaperSize(Me.mPaperSize)
        If paper IsNot Nothing Then
            ' PaperSize measures in hundredths of an inch, so dividing by 100 yields inches; for
            ' example 850 by 1100 becomes 8.5 by 11.
            pageWidth = paper.Width / 100       ' inch
            pageHeight = paper.Height / 100      ' inch
        Else
            ' 용지 크기 설정 실패 시 로그 추가
            Dim convertLog As New ConvertLog()
            ' When the paper kind is unknown, a warning is logged and the page's current size is
            ' used instead.
            convertLog.Kind = ConvertLog.LogKings.Warning
            convertLog.Message = My.Resources.ExcelPageSetupData_ConvertToVisioPage_ErrPaperSize
            Me.ConvertLogs.Add(convertLog)

            ' ResultIU reads the cell in Visio internal units (inches), the same unit the paper
            ' branch produces.
            pageWidth = shpPageSheet.Cells("PageWidth").ResultIU
            pageHeight = shpPageSheet.Cells("PageHeight").ResultIU
            ' The fallback size is normalized so width is not greater than height, giving the same
            ' portrait starting point as the paper table; a current 11 by 8.5 page becomes 8.5 by
            ' 11, and the landscape case below turns it back.
            If pageWidth > pageHeight Then
                Dim swap As Double = pageWidth
                pageWidth = pageHeight
                pageHeight = swap
            End If
        End If

        ' 용지 방향 설정
        Select Case Me.mOrientation
            Case XlOrientation.xlLandscape
                ' Landscape swaps width and height because both sources give portrait dimensions;
                ' continuing the example, 8.5 by 11 becomes 11 by 8.5.
                shpPageSheet.Cells("PrintPageOrientation").ResultIUForce = 2.0  ' 1:portrait, 2:landscape
                ' 가로 세로 변경
                Dim swap As Double = pageWidth
                pageWidth = pageHeight
                pageHeight = swap
            Case XlOrientation.xlPortrait
                ' An orientation value matching neither case leaves the print orientation cell
                ' untouched and swaps nothing.
                shpPageSheet.Cells("PrintPageOrientation").ResultIUForce = 1.0  ' 1:portrait, 2:landscape
                ' 원칙적으로는 가로 세로 변경 불필요
        End Select

        ' 페이지의 가로 세로 크기 설정
        shpPageSheet.Cells("PageWidth").Result(Microsoft.Office.Interop.Visio.VisUnitCodes.visMillimeters) = System.Math.Round(pageWidth * 25.4)     ' mm
        ' Both dimensions go from inches to whole millimetres: 11 * 25.4 = 279.4 rounds to 279 and
        ' 8.5 * 25.4 = 215.9 rounds to 216.
        shpPageSheet.Cells("PageHeight").Result(Microsoft.Office.Interop.Visio.VisUnitCodes.visMillimeters) = System.Math.Round(pageHeight * 25.4)    ' mm

        ' 크기 설정 방법 설정 ( 크기 사용 not to fix )
        shpPageSheet.Cells("DrawingSizeType").ResultIUForce = 0.0

        ' zoom 설정
        If Me.mZoom.GetType Is GetType(Boolean) Then
            ' zoom 설정이 PageX or Y に設定されている
            If CBool(Me.mZoom) = False Then
                ' zoom 設定あり
                ' OnPageを有効にする
                shpPageSheet.Cells("OnPage").FormulaForce = "TRUE"
                ' xlsの縦、横設定が数値であればそれを設定する
                If Me.mFitToPagesWide.GetType Is GetType(Boolean) Then
                    ' ページに一致（Boolean）の場合は、 1page（初期値） にしておく
                    shpPageSheet.Cells("PagesX").ResultIUForce = 1.0

                    ' ログを吐いておく
                    Dim convertLog As New ConvertLog()
                    ' A Boolean here carries no page count, so PagesX stays at one page and a
                    ' warning records that the width setting was not carried over.
                    convertLog.Kind = ConvertLog.LogKings.Warning
                    convertLog.Message = My.Resources.ExcelPageSetupData_ConvertToVisioPage_ErrFitToPagesWide
                    Me.ConvertLogs.Add(convertLog)
                Else
                    ' A numeric count is converted with CInt, so 2 sets two pages across; this
                    ' fit-to-pages mode applies only when Zoom holds False, and when Zoom holds
                    ' True no scale or page-count cell is written at all.
                    shpPageSheet.Cells("PagesX").ResultIUForce = CInt(Me.mFitToPagesWide)
                End If
                If Me.mFitToPagesTall.GetType Is GetType(Boolean) Then
                    ' ページに一致（Boolean）の場合は、 1page（初期値） にしておく
                    shpPageSheet.Cells("PagesY").ResultIUForce = 1.0

                    ' ログを吐いておく
                    Dim convertLog As New ConvertLog()
                    convertLog.Kind = ConvertLog.LogKings.Warning
                    convertLog.Message = My.Resources.ExcelPageSetupData_ConvertToVisioPage_ErrFitToPagesTall
                    Me.ConvertLogs.Add(convertLog)
                Else
                    ' Same rule for the height: a number such as 3 sets PagesY to 3, while a
                    ' Boolean leaves one page and logs a warning.
                    shpPageSheet.Cells("PagesY").ResultIUForce = CInt(Me.mFitToPagesTall)
                End If
            End If
        Else
            ' OnPageを場合は無効にする
            shpPageSheet.Cells("OnPage").FormulaForce = "FALSE"
            ' 標準の倍率はなかなか難しい
            shpPageSheet.Cells("ScaleX").FormulaForce = CStr(CInt(Me.mZoom)) & "%"
            ' A non-Boolean zoom selects percent scaling with OnPage off: CInt rounds the value
            ' and a percent sign is appended, so 75 writes "75%" to both ScaleX and ScaleY; a
            ' value CInt cannot convert throws here.
            shpPageSheet.Cells("ScaleY").FormulaForce = CStr(CInt(Me.mZoom)) & "%"
        End If

    End Sub

    ''' <summary>
    ''' Get Visio page size object
    ''' </summary>
    ''' <param name="paperKind">Paper kind number</param>
    ''' <returns>Visio page size object</returns>
    ''' <remarks></remarks>
    Private Function getPaperSize(ByVal paperKind As Integer) As System.Drawing.Printing.PaperSize
        ' Exceptions raised while enumerating the paper sizes are swallowed, so any failure ends
        ' the same way as no match.
        Try
            For Each size As System.Drawing.Printing.PaperSize In _Globals.PaperSizes
                ' The first size whose RawKind equals the requested number is returned; later
                ' entries with the same number are ignored.
                If size.RawKind = paperKind Then
                    Return size
                End If
            Next
        Catch
            'No processing.
        End Try
        ' Nothing makes ConvertToVisioPage log a warning and keep the page's current size.
        Return Nothing
    End Function

#End Region

End Class
