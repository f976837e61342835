Imports System.IO
Imports DocumentFormat.OpenXml.Packaging

''' <summary>
''' Writes a .pptx with two A4 landscape slides (780 x 540 pt): slide 1 with one rectangle, slide 2
''' with a title placeholder placed by its master and a flowchart of a terminator, a process and a
''' decision joined by two glued connectors. Positions are in points.
''' </summary>
Friend Module PowerPointFixture
    ''' <summary>
    ''' Ns is placed on every root element written here, so the a, r and p prefixes resolve in each
    ''' part.
    ''' </summary>
    Private Const Ns As String = "xmlns:a=""http://schemas.openxmlformats.org/drawingml/2006/main"" " &
        "xmlns:r=""http://schemas.openxmlformats.org/officeDocument/2006/relationships"" " &
        "xmlns:p=""http://schemas.openxmlformats.org/presentationml/2006/main"""

    ''' <summary>
    ''' The package is saved when the Using block ends, so the returned path points at a finished
    ''' file. It is always flow.pptx inside folder.
    ''' </summary>
    Public Function Create(folder As String) As String
        Dim file = Path.Combine(folder, "flow.pptx")
        Using doc = PresentationDocument.Create(file, DocumentFormat.OpenXml.PresentationDocumentType.Presentation)
            Dim pres = doc.AddPresentationPart()
            ' The master is the presentation's rIdM and the layout is the master's rIdL. The
            ' layout also gets its own relationship back to the master in the next step, so each
            ' can reach the other.
            Dim master = pres.AddNewPart(Of SlideMasterPart)("rIdM")
            Dim layout = master.AddNewPart(Of SlideLayoutPart)("rIdL")
            layout.AddPart(master)
            Write(layout, "<p:sldLayout " & Ns & ">" & Tree("") & "</p:sldLayout>")
            ' The master's title placeholder has a frame in EMU: 495300 / 12700 = 39 pt left,
            ' 274638 / 12700 ≈ 21.6 pt top, 702 x 90 pt. Slide 2's title has an empty spPr, so it
            ' can take its place only from this placeholder, matched through type="title".
            Write(master, "<p:sldMaster " & Ns & ">" & Tree(Sp(2, "Title Placeholder 1", "<p:ph type=""title""/>",
                "<a:xfrm><a:off x=""495300"" y=""274638""/><a:ext cx=""8915400"" cy=""1143000""/></a:xfrm>", "")) &
                "<p:clrMap bg1=""lt1"" tx1=""dk1"" bg2=""lt2"" tx2=""dk2"" accent1=""accent1"" accent2=""accent2"" accent3=""accent3"" " &
                "accent4=""accent4"" accent5=""accent5"" accent6=""accent6"" hlink=""hlink"" folHlink=""folHlink""/>" &
                "<p:sldLayoutIdLst><p:sldLayoutId id=""2147483649"" r:id=""rIdL""/></p:sldLayoutIdLst></p:sldMaster>")
            ' Slide 1 holds only a rectangle, so slide 2 has to be picked explicitly.
            AddSlide(pres, layout, "rId1", Sp(2, "Rectangle 1", "", Box("rect", 50, 50, 200, 40), "Notes"))
            ' All three boxes sit at left 100 with width 150, so their center x is 175, where both
            ' arrows run. Arrow 1 starts at 180 (130 + 50, the Start bottom) and ends 40 lower at
            ' 220, the Check top. Arrow 2 runs from 270 (220 + 50) to 310, the Stock top.
            AddSlide(pres, layout, "rId2",
                Sp(2, "Title 1", "<p:ph type=""title""/>", "", "Order flow") &
                Sp(3, "Start", "", Box("flowChartTerminator", 100, 130, 150, 50), "Start") &
                Sp(4, "Check", "", Box("flowChartProcess", 100, 220, 150, 50), "Check order") &
                Sp(5, "Stock", "", Box("flowChartDecision", 100, 310, 150, 80), "In stock?") &
                Cxn(6, "Arrow 1", 3, 4, 175, 180, 40) & Cxn(7, "Arrow 2", 4, 5, 175, 270, 40))
            ' The order of sldIdLst fixes the slide order. The slide size is 9906000 / 12700 = 780
            ' pt by 6858000 / 12700 = 540 pt, landscape.
            Write(pres, "<p:presentation " & Ns & "><p:sldMasterIdLst><p:sldMasterId id=""2147483648"" r:id=""rIdM""/></p:sldMasterIdLst>" &
                "<p:sldIdLst><p:sldId id=""256"" r:id=""rId1""/><p:sldId id=""257"" r:id=""rId2""/></p:sldIdLst>" &
                "<p:sldSz cx=""9906000"" cy=""6858000"" type=""A4""/><p:notesSz cx=""6858000"" cy=""9144000""/></p:presentation>")
        End Using
        Return file
    End Function

    ''' <summary>
    ''' The slide part gets the given relationship id under the presentation, which sldIdLst must
    ''' use. It is linked to the shared layout before its shape tree is written.
    ''' </summary>
    Private Sub AddSlide(pres As PresentationPart, layout As SlideLayoutPart, id As String, shapes As String)
        Dim slide = pres.AddNewPart(Of SlidePart)(id)
        slide.AddPart(layout)
        Write(slide, "<p:sld " & Ns & ">" & Tree(shapes) & "</p:sld>")
    End Sub

    ''' <summary>
    ''' FileMode.Create truncates the part's stream, so Write replaces any earlier content. The
    ''' writer is disposed before the stream, which flushes the text first. No XML declaration is
    ''' written.
    ''' </summary>
    Private Sub Write(part As OpenXmlPart, xml As String)
        Using s = part.GetStream(FileMode.Create), w As New StreamWriter(s)
            w.Write(xml)
        End Using
    End Sub

    ''' <summary>
    ''' The tree's own group properties take id 1, which is why the shape ids passed to Sp and Cxn
    ''' start at 2.
    ''' </summary>
    Private Function Tree(shapes As String) As String
        Return "<p:cSld><p:spTree><p:nvGrpSpPr><p:cNvPr id=""1"" name=""""/><p:cNvGrpSpPr/><p:nvPr/></p:nvGrpSpPr><p:grpSpPr/>" &
            shapes & "</p:spTree></p:cSld>"
    End Function

    Private Function Emu(points As Double) As String
        Return CLng(points * 12700).ToString()
    End Function

    Private Function Xfrm(left As Double, top As Double, width As Double, height As Double) As String
        Return String.Format("<a:xfrm><a:off x=""{0}"" y=""{1}""/><a:ext cx=""{2}"" cy=""{3}""/></a:xfrm>", Emu(left), Emu(top), Emu(width), Emu(height))
    End Function

    ''' <summary>Frame, preset geometry, a blue fill and a black 1 pt outline.</summary>
    Private Function Box(preset As String, left As Double, top As Double, width As Double, height As Double) As String
        Return Xfrm(left, top, width, height) & "<a:prstGeom prst=""" & preset & """><a:avLst/></a:prstGeom>" &
            "<a:solidFill><a:srgbClr val=""4F81BD""/></a:solidFill><a:ln w=""12700""><a:solidFill><a:srgbClr val=""000000""/></a:solidFill></a:ln>"
    End Function

    ''' <summary>
    ''' An empty ph leaves the shape an ordinary one, and an empty spPr gives it no frame of its
    ''' own. Every shape gets one centered 14 pt run (sz is in hundredths of a point), even where
    ''' text is only a label.
    ''' </summary>
    Private Function Sp(id As Integer, name As String, ph As String, spPr As String, text As String) As String
        Return String.Format("<p:sp><p:nvSpPr><p:cNvPr id=""{0}"" name=""{1}""/><p:cNvSpPr/><p:nvPr>{2}</p:nvPr></p:nvSpPr><p:spPr>{3}</p:spPr>" &
            "<p:txBody><a:bodyPr anchor=""ctr""/><a:p><a:pPr algn=""ctr""/><a:r><a:rPr sz=""1400""/><a:t>{4}</a:t></a:r></a:p></p:txBody></p:sp>",
            id, name, ph, spPr, text)
    End Function

    ''' <summary>A straight arrow down from (x, y), glued from the bottom of shape fromId to the top of toId.</summary>
    Private Function Cxn(id As Integer, name As String, fromId As Integer, toId As Integer, x As Double, y As Double, length As Double) As String
        ' The start is glued to site 2 and the end to site 0 for every connector. The frame has
        ' width 0 and height length, so the arrow is vertical.
        Return String.Format("<p:cxnSp><p:nvCxnSpPr><p:cNvPr id=""{0}"" name=""{1}""/><p:cNvCxnSpPr><a:stCxn id=""{2}"" idx=""2""/>" &
            "<a:endCxn id=""{3}"" idx=""0""/></p:cNvCxnSpPr><p:nvPr/></p:nvCxnSpPr><p:spPr>{4}<a:prstGeom prst=""straightConnector1""><a:avLst/></a:prstGeom>" &
            "<a:ln w=""12700""><a:solidFill><a:srgbClr val=""000000""/></a:solidFill><a:tailEnd type=""triangle""/></a:ln></p:spPr></p:cxnSp>",
            id, name, fromId, toId, Xfrm(x, y, 0, length))
    End Function
End Module
