' Test fixture: writes a small A4 .docx with DocumentFormat.OpenXml holding two pages: page 1 with a
' floating rectangle, then after a page break a flowchart drawn as Word writes it (wps shapes anchored
' to the page, connectors glued with a:stCxn / a:endCxn, text in w:txbxContent, one run in bold) and a
' group of a rectangle and an oval.
Imports System.IO
Imports System.Text
Imports DocumentFormat.OpenXml.Packaging

Public Module WordFixture

    ''' <summary>The shapes as (name, left, top, width, height) in page points: id 1 on page 1, the rest on page 2; 8 and 9 make up group 7.</summary>
    Public ReadOnly Boxes As (Name As String, Left As Double, Top As Double, Width As Double, Height As Double)() = {
        ("Rectangle 1", 100, 100, 100, 50), ("Flowchart: Terminator 2", 200, 100, 144, 36),
        ("Flowchart: Process 3", 200, 180, 144, 54), ("Flowchart: Decision 4", 200, 290, 144, 72),
        ("Straight Arrow Connector 5", 272, 136, 0, 44), ("Straight Arrow Connector 6", 272, 234, 0, 56),
        ("Group 7", 380, 180, 120, 60), ("Rectangle 8", 380, 180, 120, 30), ("Oval 9", 380, 210, 120, 30)}

    ''' <summary>Writes the document to path (overwriting it).</summary>
    Public Sub Create(path As String)
        Dim body As New StringBuilder("<w:p><w:r><w:t>Notes</w:t></w:r>" & Anchor(1, Wsp(1, "rect", "", "")) & "</w:p>")
        body.Append("<w:p><w:r><w:br w:type=""page""/></w:r></w:p><w:p>")
        body.Append(Anchor(2, Wsp(2, "flowChartTerminator", Run("Start", ""), "")))
        body.Append(Anchor(3, Wsp(3, "flowChartProcess", Run("Do ", "") & Run("work", "<w:b/>"), "")))
        body.Append(Anchor(4, Wsp(4, "flowChartDecision", Run("OK?", ""), "")))
        body.Append(Anchor(5, Wsp(5, "straightConnector1", "", "<a:stCxn id=""2"" idx=""2""/><a:endCxn id=""3"" idx=""0""/>")))
        body.Append(Anchor(6, Wsp(6, "straightConnector1", "", "<a:stCxn id=""3"" idx=""2""/><a:endCxn id=""4"" idx=""0""/>")))
        body.Append(Anchor(7, "<wpg:wgp><wpg:cNvGrpSpPr/><wpg:grpSpPr><a:xfrm><a:off x=""0"" y=""0""/>" & Ext(120, 60) &
            "<a:chOff x=""0"" y=""0""/><a:chExt cx=""" & Emu(120) & """ cy=""" & Emu(60) & """/></a:xfrm></wpg:grpSpPr>" &
            Wsp(8, "rect", Run("Note", ""), "") & Wsp(9, "ellipse", "", "") & "</wpg:wgp>"))
        body.Append("</w:p><w:sectPr><w:pgSz w:w=""11906"" w:h=""16838""/>" &
                    "<w:pgMar w:top=""1440"" w:right=""1440"" w:bottom=""1440"" w:left=""1440"" w:header=""708"" w:footer=""708"" w:gutter=""0""/></w:sectPr>")
        Using doc = WordprocessingDocument.Create(path, DocumentFormat.OpenXml.WordprocessingDocumentType.Document)
            Dim xml = "<?xml version=""1.0"" encoding=""UTF-8"" standalone=""yes""?><w:document " &
                "xmlns:w=""http://schemas.openxmlformats.org/wordprocessingml/2006/main"" " &
                "xmlns:wp=""http://schemas.openxmlformats.org/drawingml/2006/wordprocessingDrawing"" " &
                "xmlns:a=""http://schemas.openxmlformats.org/drawingml/2006/main"" " &
                "xmlns:wps=""http://schemas.microsoft.com/office/word/2010/wordprocessingShape"" " &
                "xmlns:wpg=""http://schemas.microsoft.com/office/word/2010/wordprocessingGroup""><w:body>" & body.ToString() & "</w:body></w:document>"
            Using data As New MemoryStream(Encoding.UTF8.GetBytes(xml))
                doc.AddMainDocumentPart().FeedData(data)
            End Using
        End Using
    End Sub

    Private Function Emu(points As Double) As Long
        Return CLng(points * 12700)
    End Function

    Private Function Ext(width As Double, height As Double) As String
        Return "<a:ext cx=""" & Emu(width) & """ cy=""" & Emu(height) & """/>"
    End Function

    Private Function Run(text As String, props As String) As String
        Return "<w:r><w:rPr>" & props & "</w:rPr><w:t xml:space=""preserve"">" & text & "</w:t></w:r>"
    End Function

    ''' <summary>A run holding shape id's graphic anchored to the page at its box.</summary>
    Private Function Anchor(id As Integer, graphic As String) As String
        Dim b = Boxes(id - 1)
        Return String.Format("<w:r><w:drawing><wp:anchor simplePos=""0"" relativeHeight=""{0}"" behindDoc=""0"" locked=""0"" layoutInCell=""1"" allowOverlap=""1"">" &
            "<wp:simplePos x=""0"" y=""0""/><wp:positionH relativeFrom=""page""><wp:posOffset>{1}</wp:posOffset></wp:positionH>" &
            "<wp:positionV relativeFrom=""page""><wp:posOffset>{2}</wp:posOffset></wp:positionV><wp:extent cx=""{3}"" cy=""{4}""/><wp:wrapNone/>" &
            "<wp:docPr id=""{0}"" name=""{5}""/><a:graphic><a:graphicData uri=""http://schemas.microsoft.com/office/word/2010/wordprocessing{6}"">{7}" &
            "</a:graphicData></a:graphic></wp:anchor></w:drawing></w:r>", id, Emu(b.Left), Emu(b.Top), Emu(b.Width), Emu(b.Height), b.Name,
            If(id = 7, "Group", "Shape"), graphic)
    End Function

    ''' <summary>A wps shape: a group member (id 8 and up) is named and placed in the group, a top-level one sits at 0, 0 (its anchor places it).</summary>
    Private Function Wsp(id As Integer, prst As String, runs As String, connection As String) As String
        Dim b = Boxes(id - 1), g = Boxes(6), member = id > 7
        Return If(member, "<wps:wsp><wps:cNvPr id=""" & id & """ name=""" & b.Name & """/>", "<wps:wsp>") &
            If(connection = "", "<wps:cNvSpPr/>", "<wps:cNvCnPr>" & connection & "</wps:cNvCnPr>") &
            "<wps:spPr><a:xfrm><a:off x=""" & If(member, Emu(b.Left - g.Left), 0) & """ y=""" & If(member, Emu(b.Top - g.Top), 0) & """/>" & Ext(b.Width, b.Height) &
            "</a:xfrm><a:prstGeom prst=""" & prst & """><a:avLst/></a:prstGeom><a:solidFill><a:srgbClr val=""FFFFFF""/></a:solidFill>" &
            "<a:ln w=""12700""><a:solidFill><a:srgbClr val=""000000""/></a:solidFill>" & If(connection = "", "", "<a:tailEnd type=""triangle""/>") & "</a:ln></wps:spPr>" &
            If(runs = "", "", "<wps:txbx><w:txbxContent><w:p><w:pPr><w:jc w:val=""center""/></w:pPr>" & runs & "</w:p></w:txbxContent></wps:txbx>") &
            "<wps:bodyPr anchor=""ctr""/></wps:wsp>"
    End Function

End Module
