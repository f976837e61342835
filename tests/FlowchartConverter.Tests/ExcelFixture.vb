' Test fixture: writes a small .xlsx with DocumentFormat.OpenXml whose sheet "Flow" holds a flowchart as
' Excel writes it (xdr:sp / xdr:cxnSp with a:stCxn / a:endCxn, xdr:style references) and page setup,
' and a second sheet "Notes" without drawing.
Imports System.IO
Imports System.Text
Imports DocumentFormat.OpenXml.Packaging

Public Module ExcelFixture

    ''' <summary>
    ''' The three namespace URIs are spliced into the hand-built XML strings. The main one is the
    ''' default namespace of the workbook and sheet roots, the relationships one backs every r:id
    ''' attribute, and the DrawingML one is bound to prefix a on the drawing root.
    ''' </summary>
    Private Const NsA As String = "http://schemas.openxmlformats.org/drawingml/2006/main"
    Private Const NsMain As String = "http://schemas.openxmlformats.org/spreadsheetml/2006/main"
    Private Const NsR As String = "http://schemas.openxmlformats.org/officeDocument/2006/relationships"

    ''' <summary>The sheet's shapes as (name, left, top, width, height) in points, in Z-order; drawing id = index + 2.</summary>
    Public ReadOnly Boxes As (Name As String, Left As Double, Top As Double, Width As Double, Height As Double)() = {
        ("Flowchart: Terminator 1", 100, 30, 120, 40), ("Flowchart: Process 2", 100, 110, 120, 50),
        ("Flowchart: Decision 3", 100, 200, 120, 70), ("5-Point Star 4", 300, 205, 60, 60),
        ("Straight Arrow Connector 5", 160, 70, 0, 40), ("Straight Arrow Connector 6", 160, 160, 0, 40),
        ("Elbow Connector 7", 220, 235, 80, 0)}

    ''' <summary>Writes the workbook to path (overwriting it).</summary>
    Public Sub Create(path As String)
        ' The package is written out only when the Using block disposes it, so the file at path is
        ' complete only after Create returns.
        Using doc = SpreadsheetDocument.Create(path, DocumentFormat.OpenXml.SpreadsheetDocumentType.Workbook)
            Dim book = doc.AddWorkbookPart()
            ' The r:id values rId1 and rId2 here must match the ids given to AddNewPart below, or
            ' the sheets would not resolve to their parts. Flow is listed first, so it is the
            ' first sheet.
            Feed(book, "<workbook xmlns=""" & NsMain & """ xmlns:r=""" & NsR & """><sheets>" &
                 "<sheet name=""Flow"" sheetId=""1"" r:id=""rId1""/><sheet name=""Notes"" sheetId=""2"" r:id=""rId2""/>" &
                 "</sheets></workbook>")
            Dim flow = book.AddNewPart(Of WorksheetPart)("rId1")
            ' The drawing element's r:id names a relationship of this worksheet part, not of the
            ' workbook. Relationship ids are scoped per part, so reusing rId1 does not clash with
            ' the workbook's rId1.
            Feed(flow, "<worksheet xmlns=""" & NsMain & """ xmlns:r=""" & NsR & """><sheetData/>" &
                 "<pageMargins left=""0.7"" right=""0.7"" top=""0.75"" bottom=""0.75"" header=""0.3"" footer=""0.3""/>" &
                 "<pageSetup paperSize=""1"" scale=""80"" orientation=""landscape""/><drawing r:id=""rId1""/></worksheet>")
            ' Adding the drawings part under the worksheet as rId1 is what makes the drawing
            ' element above point at it.
            Feed(flow.AddNewPart(Of DrawingsPart)("rId1"), Drawing())
            ' Notes gets no drawing element and no r prefix, so it has a sheet with no shapes.
            Feed(book.AddNewPart(Of WorksheetPart)("rId2"), "<worksheet xmlns=""" & NsMain & """><sheetData/></worksheet>")
        End Using
    End Sub

    ''' <summary>
    ''' Prepends an XML declaration that names UTF-8 and encodes the text as UTF-8, so the
    ''' declaration matches the bytes; FeedData then replaces the part's content with them.
    ''' </summary>
    Private Sub Feed(part As OpenXmlPart, xml As String)
        Using data As New MemoryStream(Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""UTF-8"" standalone=""yes""?>" & xml))
            part.FeedData(data)
        End Using
    End Sub

    ''' <summary>
    ''' Shapes are appended in Boxes order (ids 2 to 8), so the document order, and with it the
    ''' Z-order, follows the array. The four auto shapes come first and the three connectors last.
    ''' </summary>
    Private Function Drawing() As String
        Dim d As New StringBuilder("<xdr:wsDr xmlns:xdr=""http://schemas.openxmlformats.org/drawingml/2006/spreadsheetDrawing"" xmlns:a=""" & NsA & """>")
        d.Append(AutoShape(2, "flowChartTerminator", Para(Run("Start", ""))))
        ' Sizes are in hundredths of a point, so the bold "Read " run is 12 pt. The italic "input"
        ' run and the "data" run fall back to 11 pt, and only "input" carries its own solid fill
        ' color.
        d.Append(AutoShape(3, "flowChartProcess", Para(Run("Read ", " b=""1"" sz=""1200""") & Run("input", " i=""1""", "FF0000")) & Para(Run("data", ""))))
        d.Append(AutoShape(4, "flowChartDecision", Para(Run("OK?", ""))))
        ' The star gets no paragraphs, so AutoShape writes an empty centered paragraph in their
        ' place.
        d.Append(AutoShape(5, "star5", ""))
        ' Each call takes the start shape and site, then the end shape and site. Id 6 takes its
        ' box and name from Boxes(4), "Straight Arrow Connector 5": a line at x 160, the
        ' terminator's center (100 + 120 / 2), running from y 70 (30 + 40, its bottom) to y 110
        ' (the process top).
        d.Append(Connector(6, "straightConnector1", 2, 2, 3, 0))
        d.Append(Connector(7, "straightConnector1", 3, 2, 4, 0))
        ' The elbow runs from the decision's right edge (100 + 120 = 220) at its middle height
        ' (200 + 70 / 2 = 235) to the star's left edge at x 300. The star's middle is also 205 +
        ' 60 / 2 = 235, so the box has height 0.
        d.Append(Connector(8, "bentConnector3", 4, 3, 5, 1))
        Return d.Append("</xdr:wsDr>").ToString()
    End Function

    ''' <summary>An absoluteAnchor around shape id's box.</summary>
    Private Function Anchor(id As Integer, shape As String) As String
        ' Ids map to Boxes by id - 2, so only ids 2 to 8 are valid; any other id throws
        ' IndexOutOfRangeException.
        Dim b = Boxes(id - 2)
        ' The anchor uses the same EMU values as the shape's own xfrm, so the anchor box and the
        ' shape frame agree.
        Return String.Format("<xdr:absoluteAnchor><xdr:pos x=""{0}"" y=""{1}""/><xdr:ext cx=""{2}"" cy=""{3}""/>{4}<xdr:clientData/></xdr:absoluteAnchor>",
                             Emu(b.Left), Emu(b.Top), Emu(b.Width), Emu(b.Height), shape)
    End Function

    ''' <summary>
    ''' There are 12700 EMU per point, so a 120 pt width becomes 1524000. CLng rounds halves to
    ''' even, but every Boxes value is whole, so each result is exact.
    ''' </summary>
    Private Function Emu(points As Double) As Long
        Return CLng(points * 12700)
    End Function

    ''' <summary>
    ''' The empty avLst leaves the preset geometry at its default adjustments.
    ''' </summary>
    Private Function Xfrm(id As Integer, prst As String) As String
        Dim b = Boxes(id - 2)
        Return String.Format("<a:xfrm><a:off x=""{0}"" y=""{1}""/><a:ext cx=""{2}"" cy=""{3}""/></a:xfrm><a:prstGeom prst=""{4}""><a:avLst/></a:prstGeom>",
                             Emu(b.Left), Emu(b.Top), Emu(b.Width), Emu(b.Height), prst)
    End Function

    ''' <summary>
    ''' Fill and line color are given only as theme style references (fillRef and lnRef on accent1),
    ''' with no explicit fill. A txBody needs at least one paragraph, hence the placeholder
    ''' paragraph when paragraphs is empty.
    ''' </summary>
    Private Function AutoShape(id As Integer, prst As String, paragraphs As String) As String
        Return Anchor(id, "<xdr:sp macro="""" textlink=""""><xdr:nvSpPr><xdr:cNvPr id=""" & id & """ name=""" & Boxes(id - 2).Name & """/><xdr:cNvSpPr/></xdr:nvSpPr>" &
            "<xdr:spPr>" & Xfrm(id, prst) & "</xdr:spPr>" &
            "<xdr:style><a:lnRef idx=""2""><a:schemeClr val=""accent1""><a:shade val=""50000""/></a:schemeClr></a:lnRef><a:fillRef idx=""1""><a:schemeClr val=""accent1""/></a:fillRef></xdr:style>" &
            "<xdr:txBody><a:bodyPr vertOverflow=""clip"" rtlCol=""0"" anchor=""ctr""/><a:lstStyle/>" &
            If(paragraphs = "", "<a:p><a:pPr algn=""ctr""/><a:endParaRPr lang=""en-US"" sz=""1100""/></a:p>", paragraphs) & "</xdr:txBody></xdr:sp>")
    End Function

    Private Function Para(runs As String) As String
        Return "<a:p><a:pPr algn=""ctr""/>" & runs & "</a:p>"
    End Function

    ''' <summary>
    ''' attributes must start with a space, because it is appended straight after lang. The 11 pt
    ''' default is added only when attributes has no sz=. For example, " b=""1"" sz=""1200""" keeps
    ''' 12 pt, while " i=""1""" gets sz 1100. A color of Nothing omits the solidFill element.
    ''' </summary>
    Private Function Run(text As String, attributes As String, Optional color As String = Nothing) As String
        Return "<a:r><a:rPr lang=""en-US""" & attributes & If(attributes.Contains("sz="), "", " sz=""1100""") & ">" &
            If(color Is Nothing, "", "<a:solidFill><a:srgbClr val=""" & color & """/></a:solidFill>") & "</a:rPr><a:t>" & text & "</a:t></a:r>"
    End Function

    ''' <summary>
    ''' stCxn and endCxn hold the drawing ids and connection-site indices of the shapes being
    ''' joined. The triangle tailEnd puts the arrowhead at the end shape. The style references line
    ''' index 1 and fill index 0 instead of giving explicit colors.
    ''' </summary>
    Private Function Connector(id As Integer, prst As String, fromId As Integer, fromSite As Integer, toId As Integer, toSite As Integer) As String
        Return Anchor(id, "<xdr:cxnSp macro=""""><xdr:nvCxnSpPr><xdr:cNvPr id=""" & id & """ name=""" & Boxes(id - 2).Name & """/><xdr:cNvCxnSpPr>" &
            "<a:stCxn id=""" & fromId & """ idx=""" & fromSite & """/><a:endCxn id=""" & toId & """ idx=""" & toSite & """/></xdr:cNvCxnSpPr></xdr:nvCxnSpPr>" &
            "<xdr:spPr>" & Xfrm(id, prst) & "<a:ln><a:tailEnd type=""triangle""/></a:ln></xdr:spPr>" &
            "<xdr:style><a:lnRef idx=""1""><a:schemeClr val=""accent1""/></a:lnRef><a:fillRef idx=""0""><a:schemeClr val=""accent1""/></a:fillRef></xdr:style></xdr:cxnSp>")
    End Function

End Module
