' Stand-in: an Excel worksheet read from its .xlsx part: drawing shapes, column widths and row heights,
' cell values, page setup, and Excel's own TextFrame over a shape's text.
Imports System.Globalization
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports HostStandIns.OfficeModel
Imports X = DocumentFormat.OpenXml.Spreadsheet

Namespace Excel

    Public Class Worksheet : Implements IShapeHost
        Private Const ColumnCount As Integer = 16384, RowCount As Integer = 1048576
        Private ReadOnly mApp As Application
        Private ReadOnly mColWidths As New Dictionary(Of Integer, Single)
        Private ReadOnly mRowHeights As New Dictionary(Of Integer, Single)
        Private mDefaultColWidth As Single = 48
        Private mDefaultRowHeight As Single = 15
        Public ReadOnly Property Name As String
        Public ReadOnly Property Shapes As Shapes
        Public ReadOnly Property PageSetup As New PageSetup
        Public ReadOnly Property Cells As New Cells

        Friend Sub New(app As Application, name As String)
            mApp = app
            Me.Name = name
            Shapes = New Shapes(Me)
        End Sub

        ''' <summary>
        ''' Empty body: Excel makes this the active sheet, but nothing here keeps track of an active
        ''' sheet.
        ''' </summary>
        Public Sub Activate()
        End Sub

        ''' <summary>The whole sheet's extent: Columns.Width and Rows.Height are the sums over all columns and rows.</summary>
        Public ReadOnly Property Columns As SheetRange
            Get
                Return New SheetRange(ColumnCount * mDefaultColWidth + mColWidths.Sum(Function(c) c.Value - mDefaultColWidth),
                                      RowCount * mDefaultRowHeight + mRowHeights.Sum(Function(r) r.Value - mDefaultRowHeight))
            End Get
        End Property

        Public ReadOnly Property Rows As SheetRange
            Get
                Return Columns
            End Get
        End Property

        Private ReadOnly Property Selection As ShapeSelection Implements IShapeHost.Selection
            Get
                Return mApp.Selection
            End Get
        End Property

        Private Function TextFrameFor(shape As Shape) As Object Implements IShapeHost.TextFrameFor
            Return New TextFrame(shape.Text)
        End Function

        Private Function ColumnWidth(col As Integer) As Double
            Dim w As Single
            Return If(mColWidths.TryGetValue(col, w), w, mDefaultColWidth)
        End Function

        Private Function RowHeight(row As Integer) As Double
            Dim h As Single
            Return If(mRowHeights.TryGetValue(row, h), h, mDefaultRowHeight)
        End Function

        ''' <summary>A width in characters of the default font's digit (7 px) as points.</summary>
        Private Shared Function ColumnPoints(chars As Double) As Single
            Return CSng(System.Math.Truncate((256 * chars + System.Math.Truncate(128 / 7)) / 256 * 7) * 0.75)
        End Function

        Friend Sub Load(part As WorksheetPart, reader As DrawingReader, strings As List(Of String))
            Dim ws = part.Worksheet
            Dim fmt = ws.GetFirstChild(Of X.SheetFormatProperties)()
            If fmt?.DefaultColumnWidth IsNot Nothing Then
                mDefaultColWidth = ColumnPoints(fmt.DefaultColumnWidth.Value)
            ElseIf fmt?.BaseColumnWidth IsNot Nothing Then
                mDefaultColWidth = CSng(System.Math.Ceiling((fmt.BaseColumnWidth.Value * 7 + 5) / 8.0) * 8 * 0.75)
            End If
            If fmt?.DefaultRowHeight IsNot Nothing Then mDefaultRowHeight = CSng(fmt.DefaultRowHeight.Value)
            For Each c In ws.Descendants(Of X.Column)()
                For i = CInt(c.Min.Value) To CInt(c.Max.Value)
                    mColWidths(i) = If(c.Hidden IsNot Nothing AndAlso c.Hidden.Value, 0, ColumnPoints(If(c.Width?.Value, 0)))
                Next
            Next
            For Each r In ws.Descendants(Of X.Row)()
                If r.Hidden IsNot Nothing AndAlso r.Hidden.Value Then
                    mRowHeights(CInt(r.RowIndex.Value)) = 0
                ElseIf r.Height IsNot Nothing Then
                    mRowHeights(CInt(r.RowIndex.Value)) = CSng(r.Height.Value)
                End If
                For Each c In r.Elements(Of X.Cell)()
                    If c.CellReference IsNot Nothing Then Cells.Values(CellKey(c.CellReference.Value)) = CellValue(c, strings)
                Next
            Next
            PageSetup.Load(ws)
            ' Only DrawingML drawing shapes are read, so cell comments and form controls stay out
            ' of Shapes, though Excel lists them in Worksheet.Shapes.
            Dim drawing = part.DrawingsPart?.WorksheetDrawing
            If drawing Is Nothing Then Return
            For Each anchor In drawing.ChildElements
                For Each el In anchor.ChildElements.Select(Function(e) DrawingReader.ShapeElement(e)).Where(Function(e) e IsNot Nothing)
                    Dim s = reader.ReadShape(el, Shapes)
                    If s.Width = 0 AndAlso s.Height = 0 Then PlaceByAnchor(s, anchor)
                    Shapes.AddItem(s)
                Next
            Next
            DrawingReader.Finish(Shapes)
        End Sub

        ''' <summary>Places a shape whose drawing gives no size (a chart frame) by its cell anchor.</summary>
        Private Sub PlaceByAnchor(s As Shape, anchor As OpenXmlElement)
            Dim from = Kid(anchor, "from"), [to] = Kid(anchor, "to"), ext = Kid(anchor, "ext"), pos = Kid(anchor, "pos")
            If from IsNot Nothing Then
                s.Left = MarkerX(from) : s.Top = MarkerY(from)
            Else
                s.Left = Emu(Attr(pos, "x")) : s.Top = Emu(Attr(pos, "y"))
            End If
            If [to] IsNot Nothing Then
                s.Width = MarkerX([to]) - s.Left : s.Height = MarkerY([to]) - s.Top
            Else
                s.Width = Emu(Attr(ext, "cx")) : s.Height = Emu(Attr(ext, "cy"))
            End If
        End Sub

        Private Function MarkerX(marker As OpenXmlElement) As Single
            Dim col = CInt(Kid(marker, "col").InnerText)
            Return CSng(Enumerable.Range(1, col).Sum(Function(c) ColumnWidth(c))) + Emu(Kid(marker, "colOff").InnerText)
        End Function

        Private Function MarkerY(marker As OpenXmlElement) As Single
            Dim row = CInt(Kid(marker, "row").InnerText)
            Return CSng(Enumerable.Range(1, row).Sum(Function(r) RowHeight(r))) + Emu(Kid(marker, "rowOff").InnerText)
        End Function

        ''' <summary>"B17" as (17, 2).</summary>
        Private Shared Function CellKey(reference As String) As (Integer, Integer)
            Dim col = 0, i = 0
            While Char.IsLetter(reference(i))
                col = col * 26 + (AscW(Char.ToUpperInvariant(reference(i))) - 64)
                i += 1
            End While
            Return (CInt(reference.Substring(i)), col)
        End Function

        Private Shared Function CellValue(c As X.Cell, strings As List(Of String)) As Object
            Dim text = c.CellValue?.Text
            Select Case c.DataType?.InnerText
                Case "s" : Return strings(CInt(text))
                Case "inlineStr" : Return c.InlineString?.InnerText
                ' An error cell ("e") gives its text as a String, while Excel's Range.Value
                ' returns an error value for it.
                Case "str", "e" : Return text
                Case "b" : Return text = "1"
                ' Date-formatted numbers stay Doubles here, while Excel's Range.Value returns them
                ' as Date and only Value2 gives the serial number.
                Case Else : Return If(text Is Nothing, Nothing, CObj(Double.Parse(text, CultureInfo.InvariantCulture)))
            End Select
        End Function
    End Class

    Public Class SheetRange
        Public ReadOnly Property Width As Double
        Public ReadOnly Property Height As Double

        Friend Sub New(width As Double, height As Double)
            Me.Width = width
            Me.Height = height
        End Sub
    End Class

    Public Class Cells
        Friend ReadOnly Values As New Dictionary(Of (Integer, Integer), Object)

        ''' <summary>
        ''' Excel's Cells(row, column) is a Range with a writable Value and many more members, but
        ''' this one only reads the values loaded from the file.
        ''' </summary>
        Default Public ReadOnly Property Item(Row As Integer, Column As Integer) As Cell
            Get
                Dim v As Object = Nothing
                Values.TryGetValue((Row, Column), v)
                Return New Cell(v)
            End Get
        End Property
    End Class

    Public Class Cell
        ''' <summary>Nothing for an empty cell; else a String, Double or Boolean.</summary>
        Public ReadOnly Property Value As Object

        Friend Sub New(value As Object)
            Me.Value = value
        End Sub
    End Class

    ''' <summary>Margins in points; Zoom and FitToPages* are an Integer or False, as Excel gives them.</summary>
    Public Class PageSetup
        Public Property LeftMargin As Double = 50.4
        Public Property RightMargin As Double = 50.4
        Public Property TopMargin As Double = 54
        Public Property BottomMargin As Double = 54
        Public Property Orientation As Integer = 1
        Public Property PaperSize As Integer = 9
        Public Property Zoom As Object = 100
        Public Property FitToPagesWide As Object = 1
        Public Property FitToPagesTall As Object = 1

        Friend Sub Load(ws As X.Worksheet)
            Dim m = ws.GetFirstChild(Of X.PageMargins)()
            If m IsNot Nothing Then
                LeftMargin = If(m.Left?.Value, 0.7) * 72 : RightMargin = If(m.Right?.Value, 0.7) * 72
                TopMargin = If(m.Top?.Value, 0.75) * 72 : BottomMargin = If(m.Bottom?.Value, 0.75) * 72
            End If
            Dim ps = ws.GetFirstChild(Of X.PageSetup)()
            If ps IsNot Nothing Then
                If ps.Orientation?.InnerText = "landscape" Then Orientation = 2
                If ps.PaperSize IsNot Nothing Then PaperSize = CInt(ps.PaperSize.Value)
                If ps.Scale IsNot Nothing Then Zoom = CInt(ps.Scale.Value)
                Dim wide = If(ps.FitToWidth?.Value, 1UI), tall = If(ps.FitToHeight?.Value, 1UI)
                FitToPagesWide = If(wide = 0, CObj(False), CInt(wide))
                FitToPagesTall = If(tall = 0, CObj(False), CInt(tall))
            End If
            Dim fit = ws.SheetProperties?.PageSetupProperties?.FitToPage
            If fit IsNot Nothing AndAlso fit.Value Then Zoom = False
        End Sub
    End Class

    ''' <summary>Excel's TextFrame: alignments as XlHAlign / XlVAlign numbers, margins in points.</summary>
    Public Class TextFrame
        Private ReadOnly mBody As TextBody

        Friend Sub New(body As TextBody)
            mBody = body
        End Sub

        ''' <summary>
        ''' These TextFrame members are read-only here, while Excel lets its alignments, margins and
        ''' orientation be set.
        ''' </summary>
        Public ReadOnly Property HorizontalAlignment As Integer
            Get
                Dim i = Array.IndexOf({"ctr", "r", "just", "dist"}, mBody.AlignAt(0))
                Return If(i < 0, -4131, {-4108, -4152, -4130, -4117}(i))
            End Get
        End Property

        Public ReadOnly Property VerticalAlignment As Integer
            Get
                Dim i = Array.IndexOf({"ctr", "b", "just", "dist"}, mBody.Anchor)
                Return If(i < 0, -4160, {-4108, -4107, -4130, -4117}(i))
            End Get
        End Property

        Public ReadOnly Property MarginBottom As Single
            Get
                Return mBody.MarginBottom
            End Get
        End Property

        Public ReadOnly Property MarginLeft As Single
            Get
                Return mBody.MarginLeft
            End Get
        End Property

        Public ReadOnly Property MarginRight As Single
            Get
                Return mBody.MarginRight
            End Get
        End Property

        Public ReadOnly Property MarginTop As Single
            Get
                Return mBody.MarginTop
            End Get
        End Property

        Public ReadOnly Property Orientation As Integer
            Get
                Return mBody.Orientation
            End Get
        End Property
    End Class

End Namespace
