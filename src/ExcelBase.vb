Imports System.Runtime.InteropServices

''' <summary>
''' Holds one automated spreadsheet application for its whole lifetime and at most one workbook
''' inside it. Every open method fills mXlsWorkbook and mXlsWorkSheets, CloseWorkbook clears
''' both, and the drawing and reading helpers work on sheets that derived classes obtain through
''' GetSheet.
''' </summary>
Friend MustInherit Class ExcelBase : Implements IDisposable

    ''' <summary>
    ''' Starts the application by late-bound COM creation and caches its Workbooks collection.
    ''' The one-open checks below read that collection's Count. If the start fails, the original
    ''' exception is replaced by a FileEditorRunException carrying a resource message.
    ''' </summary>
    Protected Sub New()
        Try
            mXlsApplication = CreateObject("Excel.Application")
        Catch ex As Exception
            Throw New FileEditorRunException(My.Resources.Resources.ExcelBase_ErrFailStartExcel)
        End Try
        mXlsWorkbooks = mXlsApplication.Workbooks
    End Sub

    ''' <summary>
    ''' Passes straight through to the application's own flag, so the setting covers every
    ''' workbook it handles.
    ''' </summary>
    Public Property DisplayAlerts() As Boolean
        Get
            Return mXlsApplication.DisplayAlerts
        End Get
        Set(ByVal value As Boolean)
            mXlsApplication.DisplayAlerts = value
        End Set
    End Property

    Public Function GetVersion() As String
        Return mXlsApplication.Version
    End Function

    Public Sub AddNewWorkbook()
        If mXlsWorkbooks.Count > 0 Then Throw New Exception(My.Resources.Resources.ExcelBase_ErrOnlyOneOpen)
        mXlsWorkbook = mXlsWorkbooks.Add
        mXlsWorkSheets = mXlsWorkbook.WorkSheets
    End Sub

    ''' <summary>
    ''' If the file is missing and noFindToSave is True, a new workbook is created and saved
    ''' under fullName. Every failure in this method surfaces as FileEditorOpenException,
    ''' including the one-open check and the not-found message, so callers see a single
    ''' exception type.
    ''' </summary>
    Public Sub OpenWorkbook(ByVal fullName As String, ByVal noFindToSave As Boolean)
        Try
            If mXlsWorkbooks.Count > 0 Then Throw New Exception(My.Resources.Resources.ExcelBase_ErrOnlyOneOpen)
            If IO.File.Exists(fullName) Then
                ' UpdateLinks 0 keeps external links from being refreshed while the file
                ' opens.
                mXlsWorkbook = mXlsWorkbooks.Open(fullName, UpdateLinks:=0)
            ElseIf noFindToSave = True Then
                mXlsWorkbook = mXlsWorkbooks.Add
                mXlsWorkbook.SaveAs(fullName)
            Else
                Throw New Exception(String.Format(My.Resources.Resources.ExcelBase_ErrNotFoundFile, fullName))
            End If
            mXlsWorkSheets = mXlsWorkbook.WorkSheets
        Catch ex As Exception
            ' A workbook added or opened here whose sheets were not set is closed again.
            If mXlsWorkbook IsNot Nothing AndAlso mXlsWorkSheets Is Nothing Then CloseWorkbook()
            Throw New FileEditorOpenException(String.Format(My.Resources.Resources.ExcelBase_ErrFailOpenFile, fullName))
        End Try
    End Sub

    Public Sub OpenWorkbookFromTemplate(ByVal templateName As String)
        If mXlsWorkbooks.Count > 0 Then Throw New Exception(My.Resources.Resources.ExcelBase_ErrOnlyOneOpen)
        ' Creates a new, still-unnamed workbook based on the template, so the template file
        ' itself stays untouched.
        mXlsWorkbook = mXlsWorkbooks.Add(templateName)
        mXlsWorkSheets = mXlsWorkbook.WorkSheets
    End Sub

    Public Sub OpenWorkbookFromTemplate(ByVal templateName As String, ByVal fullName As String)
        If mXlsWorkbooks.Count > 0 Then Throw New Exception(My.Resources.Resources.ExcelBase_ErrOnlyOneOpen)
        ' Opens the template itself and saves it under fullName right away, so a later
        ' SaveWorkbook writes to fullName and not to the template.
        mXlsWorkbook = mXlsWorkbooks.Open(templateName)
        mXlsWorkbook.SaveAs(fullName)
        mXlsWorkSheets = mXlsWorkbook.WorkSheets
    End Sub

    Public Sub SaveWorkbook()
        mXlsWorkbook.Save()
    End Sub

    ''' <summary>
    ''' Releases the sheets collection before closing the workbook, and closes without saving.
    ''' The cached Workbooks collection stays alive so another workbook can be opened
    ''' afterwards.
    ''' </summary>
    Public Sub CloseWorkbook()
        NAR(mXlsWorkSheets) : mXlsWorkSheets = Nothing
        mXlsWorkbook.Close(False)
        NAR(mXlsWorkbook) : mXlsWorkbook = Nothing
    End Sub

    ''' <summary>
    ''' Scans sheets by index from 1 and releases each non-matching one. The match is returned
    ''' unreleased, so the caller owns it and must release it with NAR. Returns Nothing when no
    ''' name matches exactly.
    ''' </summary>
    Protected Function GetSheet(ByVal sheetName As String) As Object
        Dim xlsSheet As Object = Nothing
        For i As Integer = 1 To mXlsWorkSheets.Count
            xlsSheet = mXlsWorkSheets.Item(i)
            If xlsSheet.Name = sheetName Then
                Return xlsSheet
            Else
                NAR(xlsSheet) : xlsSheet = Nothing
            End If
        Next
        Return Nothing
    End Function

    Public Function GetSheetNames() As String()
        Dim xlsSheet As Object = Nothing
        ' Sized Count minus one because the array is zero-based while the sheet indexes start
        ' at 1, so Count 0 gives an empty array.
        Dim sheets(mXlsWorkSheets.Count - 1) As String
        For i As Integer = 1 To mXlsWorkSheets.Count
            xlsSheet = mXlsWorkSheets.Item(i)
            sheets(i - 1) = xlsSheet.Name
            NAR(xlsSheet) : xlsSheet = Nothing
        Next
        Return sheets
    End Function

    Protected Function GetCellValue(ByRef xlsSheet As Object, ByVal row As Integer, ByVal col As Integer) As Object
        Dim xlsCells As Object = xlsSheet.Cells
        Dim xlsCell As Object = xlsCells.Item(row, col)
        Dim v As Object = xlsCell.Value
        NAR(xlsCell) : xlsCell = Nothing
        NAR(xlsCells) : xlsCells = Nothing
        ' An empty cell comes back as an empty string, so callers can compare the result as
        ' text without a null check.
        If v Is Nothing Then Return ""
        Return v
    End Function

    ''' <summary>
    ''' Draws a narrow shape six points wide at the left edge of column col. It spans from the
    ''' vertical middle of row1's cell to the middle of row2's cell.
    ''' </summary>
    Protected Sub AddBracketShape(ByRef xlsSheet As Object, ByVal row1 As Integer, ByVal col As Integer, ByVal row2 As Integer)
        Dim xlsCells As Object = xlsSheet.Cells
        Dim cell1 As Object = xlsCells.Item(row1, col)
        Dim cell2 As Object = xlsCells.Item(row2, col)
        Dim xlsShapes As Object = xlsSheet.Shapes
        Dim left As Single = cell1.Left
        Dim top As Single = cell1.Top + cell1.Height * 0.5
        Dim width As Single = 6
        ' Height is measured from top. Example: cell1 Top 30 and Height 15 give top 37.5;
        ' cell2 Top 90 and Height 15 give 90 − 37.5 + 7.5 = 60, so the shape ends at 97.5, the
        ' middle of cell2.
        Dim height As Single = cell2.Top - top + cell2.Height * 0.5
        Dim xlsShape As Object = xlsShapes.AddShape(29, left, top, width, height)
        Dim xlsAdjustments As Object = xlsShape.Adjustments
        xlsAdjustments.Item(1) = 0
        ' The COM objects are released in reverse order of acquisition. The sheet passed in is
        ' not released here because it belongs to the caller.
        NAR(xlsAdjustments) : xlsAdjustments = Nothing
        NAR(xlsShape) : xlsShape = Nothing
        NAR(xlsShapes) : xlsShapes = Nothing
        NAR(cell2) : cell2 = Nothing
        NAR(cell1) : cell1 = Nothing
        NAR(xlsCells) : xlsCells = Nothing
    End Sub

    Protected Sub AddLineShape(ByRef xlsSheet As Object, ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer)
        Dim xlsCells As Object = xlsSheet.Cells
        Dim cell1 As Object = xlsCells.Item(row1, col1)
        Dim cell2 As Object = xlsCells.Item(row2, col2)
        Dim xlsShapes As Object = xlsSheet.Shapes
        ' Joins the centre of the first cell to the centre of the second, in points measured
        ' from the sheet's top-left corner.
        Dim beginX As Single = cell1.Left + cell1.Width * 0.5
        Dim beginY As Single = cell1.Top + cell1.Height * 0.5
        Dim endX As Single = cell2.Left + cell2.Width * 0.5
        Dim endY As Single = cell2.Top + cell2.Height * 0.5
        Dim xlsShape As Object = xlsShapes.AddLine(beginX, beginY, endX, endY)
        NAR(xlsShape) : xlsShape = Nothing
        NAR(xlsShapes) : xlsShapes = Nothing
        NAR(cell2) : cell2 = Nothing
        NAR(cell1) : cell1 = Nothing
        NAR(xlsCells) : xlsCells = Nothing
    End Sub

    Protected Sub AddArrowShape(ByRef xlsSheet As Object, ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer)
        Dim xlsCells As Object = xlsSheet.Cells
        Dim cell1 As Object = xlsCells.Item(row1, col1)
        Dim cell2 As Object = xlsCells.Item(row2, col2)
        Dim xlsShapes As Object = xlsSheet.Shapes
        Dim beginX As Single = cell1.Left + cell1.Width * 0.5
        Dim beginY As Single = cell1.Top + cell1.Height * 0.5
        Dim endX As Single = cell2.Left + cell2.Width * 0.5
        ' The end point sits on the top edge of the target cell rather than its centre, so the
        ' arrowhead touches the cell instead of covering its text.
        Dim endY As Single = cell2.Top
        Dim xlsShape As Object = xlsShapes.AddLine(beginX, beginY, endX, endY)
        Dim xlsLine As Object = xlsShape.Line
        xlsLine.EndArrowheadStyle = LineData.MsoArrowheadStyle.msoArrowheadTriangle
        xlsLine.EndArrowheadLength = LineData.MsoArrowheadLength.msoArrowheadLengthMedium
        xlsLine.EndArrowheadWidth = LineData.MsoArrowheadWidth.msoArrowheadWidthMedium
        NAR(xlsLine) : xlsLine = Nothing
        NAR(xlsShape) : xlsShape = Nothing
        NAR(xlsShapes) : xlsShapes = Nothing
        NAR(cell2) : cell2 = Nothing
        NAR(cell1) : cell1 = Nothing
        NAR(xlsCells) : xlsCells = Nothing
    End Sub

#Region " Implements IDisposable"

    Protected Overrides Sub Finalize()
        Dispose(False)
        MyBase.Finalize()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private mDisposed As Boolean

    ''' <summary>
    ''' Close and Quit run only on an explicit Dispose. The finalizer path still releases the
    ''' COM references, and the mDisposed flag makes repeated calls harmless.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)
        If Not mDisposed Then
            If disposing Then
                If mXlsWorkbook IsNot Nothing Then mXlsWorkbook.Close(False)
                If mXlsApplication IsNot Nothing Then mXlsApplication.Quit()
            End If
            ' 解放しないといけないオブジェクト群
            NAR(mXlsWorkSheets) : mXlsWorkSheets = Nothing
            NAR(mXlsWorkbook) : mXlsWorkbook = Nothing
            NAR(mXlsWorkbooks) : mXlsWorkbooks = Nothing
            NAR(mXlsApplication) : mXlsApplication = Nothing
            ' Forces a collection so any runtime wrappers still pending are finalized and the
            ' application process can exit.
            GC.Collect()
        End If
        mDisposed = True
    End Sub

    ''' <summary>
    ''' ByRef lets this clear the caller's variable even when the release throws, so no
    ''' reference is used or released twice.
    ''' </summary>
    Protected Sub NAR(ByRef o As Object)
        Try
            If o IsNot Nothing AndAlso Marshal.IsComObject(o) Then Marshal.ReleaseComObject(o)
        Finally
            o = Nothing
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' State shared with derived classes. mXlsWorkbook and mXlsWorkSheets are set together by
    ''' every open method and are Nothing again after CloseWorkbook.
    ''' </summary>
    Protected mXlsApplication As Object
    Protected mXlsWorkbook As Object
    Protected mXlsWorkbooks As Object
    Protected mXlsWorkSheets As Object

End Class
