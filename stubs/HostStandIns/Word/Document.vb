' Stand-in: a Word document read from a .docx file with DocumentFormat.OpenXml: its floating drawing
' shapes (wps shapes, groups, canvases, pictures) on the page where their paragraph falls, its inline
' shapes, its page setup and its theme fonts. No text layout is done: only page breaks (and section
' breaks) start a new page, and a paragraph, line or character that a shape is placed from is taken at
' the margin.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports HostStandIns.OfficeModel

Namespace Word

    Public Class Document : Implements IShapeHost
        Private ReadOnly mApp As Application
        Private ReadOnly mDocs As Documents
        Private mReader As New DrawingReader(Nothing)
        ''' <summary>w:rPrDefault of the styles part: the run properties that every run starts from.</summary>
        Private mRunDefaults As OpenXmlElement
        Public ReadOnly Property Shapes As Shapes
        Public ReadOnly Property ActiveWindow As Window
        Public ReadOnly Property DocumentTheme As New DocumentTheme
        Friend ReadOnly PageSetup As New PageSetup
        Friend ReadOnly Inlines As New List(Of InlineShape)
        Friend PageCount As Integer = 1

        Friend Sub New(app As Application, docs As Documents)
            mApp = app
            mDocs = docs
            Shapes = New Shapes(Me)
            ActiveWindow = New Window(app, Me)
        End Sub

        ''' <summary>Closes without saving; the document leaves Documents.</summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing)
            mDocs.RemoveItem(Me)
        End Sub

        Private ReadOnly Property Selection As ShapeSelection Implements IShapeHost.Selection
            Get
                Return mApp.Selection
            End Get
        End Property

        Private Function TextFrameFor(shape As Shape) As Object Implements IShapeHost.TextFrameFor
            Return New TextFrame2(shape.Text)
        End Function

        Friend Sub Load(path As String)
            Using pkg = WordprocessingDocument.Open(path, False)
                Dim main = pkg.MainDocumentPart
                mReader = New DrawingReader(main.ThemePart?.Theme)
                DocumentTheme.ThemeFontScheme.Load(main.ThemePart?.Theme)
                mRunDefaults = Kid(First(main.StyleDefinitionsPart?.Styles, "rPrDefault"), "rPr")
                Dim body = main.Document.Body
                PageSetup.Load(Kid(body, "sectPr"))
                Walk(body)
            End Using
            DrawingReader.Finish(Shapes)
        End Sub

        ''' <summary>Reads the drawings in document order, counting the pages that breaks start.</summary>
        Private Sub Walk(el As OpenXmlElement)
            For Each e In el.ChildElements
                Select Case e.LocalName
                    Case "br" : If Attr(e, "type") = "page" Then PageCount += 1
                    Case "pageBreakBefore" : If Attr(e, "val") Is Nothing OrElse Flag(e, "val") Then PageCount += 1
                    Case "anchor" : ReadAnchor(e)
                    Case "inline" : ReadInline(e)
                    Case "AlternateContent" : Walk(If(Kid(e, "Choice"), Kid(e, "Fallback")))
                    Case "txbxContent", "sectPr"
                    Case Else
                        Walk(e)
                        ' A paragraph that ends a section ends its page, unless the section break is continuous.
                        Dim sect = Kid(Kid(e, "pPr"), "sectPr")
                        If e.LocalName = "p" AndAlso sect IsNot Nothing AndAlso Attr(Kid(sect, "type"), "val") <> "continuous" Then PageCount += 1
                End Select
            Next
        End Sub

        ''' <summary>A floating shape: named from wp:docPr, sized by wp:extent, placed by wp:positionH/V.</summary>
        Private Sub ReadAnchor(a As OpenXmlElement)
            Dim s = ReadGraphic(First(a, "graphicData"))
            Dim docPr = Kid(a, "docPr"), ext = Kid(a, "extent")
            s.Name = Attr(docPr, "name")
            s.ID = CInt(Num(Attr(docPr, "id")))
            s.Hidden = Flag(docPr, "hidden")
            If s.Width = 0 AndAlso s.Height = 0 Then
                s.Width = Emu(Attr(ext, "cx")) : s.Height = Emu(Attr(ext, "cy"))
            End If
            Dim x = Position(Kid(a, "positionH"), s.Width, True), y = Position(Kid(a, "positionV"), s.Height, False)
            If Flag(a, "simplePos") Then
                x = Emu(Attr(Kid(a, "simplePos"), "x")) : y = Emu(Attr(Kid(a, "simplePos"), "y"))
            End If
            MoveBy(s, x - s.Left, y - s.Top)
            ScaleMembers(s, 0, 0)
            s.PageNumber = PageCount
            Shapes.AddItem(s)
        End Sub

        Private Function ReadGraphic(data As OpenXmlElement) As Shape
            Dim uri = If(Attr(data, "uri"), "")
            Dim el = data?.ChildElements.Select(Function(e) DrawingReader.ShapeElement(e)).FirstOrDefault(Function(e) e IsNot Nothing)
            Dim s As Shape
            If el IsNot Nothing Then
                s = mReader.ReadShape(el, Shapes)
            Else
                s = New Shape(Shapes) With {.AutoShapeType = -2, .Type = If(uri.EndsWith("Canvas"), 20, If(uri.EndsWith("/chart"), 3, If(uri.EndsWith("/diagram"), 24, 7)))}
                el = Kid(data, "wpc")
                If s.Type = 20 Then
                    s.Items = New Shapes(Me)
                    For Each c In el.ChildElements.Select(Function(e) DrawingReader.ShapeElement(e)).Where(Function(e) e IsNot Nothing)
                        s.Items.AddItem(mReader.ReadShape(c, s.Items))
                    Next
                End If
            End If
            If el IsNot Nothing Then ReadWordText(s, el)
            Return s
        End Function

        ''' <summary>Fills a wps shape's text (and that of a group's or canvas's members) from its w:txbxContent.</summary>
        Private Sub ReadWordText(s As Shape, el As OpenXmlElement)
            If s.Items IsNot Nothing Then
                Dim kids = el.ChildElements.Select(Function(e) DrawingReader.ShapeElement(e)).Where(Function(e) e IsNot Nothing).ToList()
                For i = 0 To kids.Count - 1
                    ReadWordText(s.Items.mItems(i), kids(i))
                Next
                Return
            End If
            Dim content = First(Kid(el, "txbx"), "txbxContent")
            If content Is Nothing Then Return
            ' The wps:bodyPr margins, anchor and direction through the shared reader; the runs follow.
            mReader.ReadText(s.Text, el, Nothing)
            Dim paras = content.ChildElements.Where(Function(p) p.LocalName = "p").ToList()
            For i = 0 To paras.Count - 1
                For Each r In paras(i).Descendants().Where(Function(x) x.LocalName = "r")
                    Dim font = RunFont(Kid(r, "rPr"))
                    For Each c In r.ChildElements
                        Dim t = If(c.LocalName = "t", c.InnerText, If(c.LocalName = "tab", vbTab, If(c.LocalName = "br" OrElse c.LocalName = "cr", vbVerticalTab, Nothing)))
                        If t IsNot Nothing Then s.Text.Runs.Add(New TextRun With {.Text = t, .Font = font})
                    Next
                Next
                If i < paras.Count - 1 Then s.Text.Runs.Add(New TextRun With {.Text = vbCr, .Font = RunFont(Nothing)})
            Next
        End Sub

        ''' <summary>The font of a run: Word's built-in default, then w:rPrDefault, then the run's own w:rPr.</summary>
        Private Function RunFont(rPr As OpenXmlElement) As FontInfo
            Dim f As New FontInfo With {.Name = "Times New Roman", .NameFarEast = "Times New Roman", .Size = 10}
            For Each pr In {mRunDefaults, rPr}.Where(Function(p) p IsNot Nothing)
                Dim fonts = Kid(pr, "rFonts"), b = Kid(pr, "b"), i = Kid(pr, "i"), sz = Kid(pr, "sz")
                f.Name = If(ThemeFontName(Attr(fonts, "asciiTheme")), If(Attr(fonts, "ascii"), f.Name))
                f.NameFarEast = If(ThemeFontName(Attr(fonts, "eastAsiaTheme")), If(Attr(fonts, "eastAsia"), f.NameFarEast))
                If sz IsNot Nothing Then f.Size = CSng(Num(Attr(sz, "val")) / 2)
                If b IsNot Nothing Then f.Bold = Attr(b, "val") Is Nothing OrElse Flag(b, "val")
                If i IsNot Nothing Then f.Italic = Attr(i, "val") Is Nothing OrElse Flag(i, "val")
            Next
            Return f
        End Function

        ''' <summary>Word names a theme font "+Body", "+Headings", "+Body Asian" or "+Headings Asian".</summary>
        Private Shared Function ThemeFontName(theme As String) As String
            If theme Is Nothing Then Return Nothing
            Return If(theme.StartsWith("major"), "+Headings", "+Body") & If(theme.EndsWith("EastAsia"), " Asian", "")
        End Function

        ''' <summary>Page points from a wp:posOffset or wp:align, measured from the page or else from the margin.</summary>
        Private Function Position(pos As OpenXmlElement, size As Single, horizontal As Boolean) As Single
            Dim ps = PageSetup
            Dim fromPage = Attr(pos, "relativeFrom") = "page"
            Dim start = If(fromPage, 0, If(horizontal, ps.LeftMargin, ps.TopMargin))
            Dim length = If(horizontal, ps.PageWidth, ps.PageHeight) - If(fromPage, 0, If(horizontal, ps.LeftMargin + ps.RightMargin, ps.TopMargin + ps.BottomMargin))
            Dim offset = Kid(pos, "posOffset")
            If offset IsNot Nothing Then Return start + Emu(offset.InnerText)
            Select Case Kid(pos, "align")?.InnerText
                Case "center" : Return start + (length - size) / 2
                Case "right", "bottom", "outside" : Return start + length - size
                Case Else : Return start
            End Select
        End Function

        Private Shared Sub MoveBy(s As Shape, dx As Single, dy As Single)
            s.Left += dx : s.Top += dy
            If s.Items IsNot Nothing Then
                For Each c In s.Items.mItems
                    MoveBy(c, dx, dy)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Word gives a group's or canvas's members' Left and Top as a twentieth of their points (the
        ''' Word editor multiplies them by 20): a group's from the page, a canvas's from the canvas.
        ''' </summary>
        Private Shared Sub ScaleMembers(s As Shape, ox As Single, oy As Single)
            If s.Items Is Nothing Then Return
            If s.Type = 20 Then ox = s.Left : oy = s.Top
            For Each c In s.Items.mItems
                ScaleMembers(c, ox, oy)
                c.Left = (c.Left - ox) / 20 : c.Top = (c.Top - oy) / 20
            Next
        End Sub

        ''' <summary>An inline picture, chart, diagram or canvas; without layout it sits at the margins.</summary>
        Private Sub ReadInline(el As OpenXmlElement)
            Dim uri = If(Attr(First(el, "graphicData"), "uri"), ""), ext = Kid(el, "extent")
            Inlines.Add(New InlineShape(Me) With {.Name = Attr(Kid(el, "docPr"), "name"), .PageNumber = PageCount,
                .Type = If(uri.EndsWith("Canvas"), 14, If(uri.EndsWith("/chart"), 12, If(uri.EndsWith("/diagram"), 15, 3))),
                .Left = PageSetup.LeftMargin, .Top = PageSetup.TopMargin, .Width = Emu(Attr(ext, "cx")), .Height = Emu(Attr(ext, "cy"))})
        End Sub
    End Class

    ''' <summary>Sizes and margins in points; WdOrientation 0 portrait, 1 landscape.</summary>
    Public Class PageSetup
        Public Property Orientation As Integer
        Public Property PageWidth As Single = 612
        Public Property PageHeight As Single = 792
        Friend LeftMargin As Single = 72, RightMargin As Single = 72, TopMargin As Single = 72, BottomMargin As Single = 72

        ''' <summary>WdPaperSize of the page size: A3 6, A4 7, A5 9, B4 10, B5 11 (JIS), Letter 2, Legal 4, else 41 (custom).</summary>
        Public ReadOnly Property PaperSize As Integer
            Get
                Dim shortMm = System.Math.Min(PageWidth, PageHeight) * 25.4 / 72, longMm = System.Math.Max(PageWidth, PageHeight) * 25.4 / 72
                Dim sizes = {(297.0, 420.0, 6), (210.0, 297.0, 7), (148.0, 210.0, 9), (257.0, 364.0, 10), (182.0, 257.0, 11), (215.9, 279.4, 2), (215.9, 355.6, 4)}
                Dim found = sizes.FirstOrDefault(Function(p) System.Math.Abs(p.Item1 - shortMm) < 1 AndAlso System.Math.Abs(p.Item2 - longMm) < 1)
                Return If(found.Item3 = 0, 41, found.Item3)
            End Get
        End Property

        ''' <summary>Reads w:pgSz and w:pgMar (twips) of the body's w:sectPr.</summary>
        Friend Sub Load(sectPr As OpenXmlElement)
            Dim sz = Kid(sectPr, "pgSz"), mar = Kid(sectPr, "pgMar")
            If sz IsNot Nothing Then
                PageWidth = CSng(Num(Attr(sz, "w")) / 20) : PageHeight = CSng(Num(Attr(sz, "h")) / 20)
                Orientation = If(Attr(sz, "orient") = "landscape", 1, 0)
            End If
            If mar IsNot Nothing Then
                LeftMargin = CSng(Num(Attr(mar, "left")) / 20) : RightMargin = CSng(Num(Attr(mar, "right")) / 20)
                TopMargin = CSng(System.Math.Abs(Num(Attr(mar, "top"))) / 20) : BottomMargin = CSng(System.Math.Abs(Num(Attr(mar, "bottom"))) / 20)
            End If
        End Sub
    End Class

    Public Class DocumentTheme
        Public ReadOnly Property ThemeFontScheme As New ThemeFontScheme
    End Class

    ''' <summary>The theme's heading (major) and body (minor) fonts; Item(1) is the Latin one.</summary>
    Public Class ThemeFontScheme
        Public Property MajorFont As New Items(Of ThemeFont)({New ThemeFont("Cambria")})
        Public Property MinorFont As New Items(Of ThemeFont)({New ThemeFont("Calibri")})

        Friend Sub Load(theme As OpenXmlElement)
            Dim major = Attr(Kid(First(theme, "majorFont"), "latin"), "typeface"), minor = Attr(Kid(First(theme, "minorFont"), "latin"), "typeface")
            If major IsNot Nothing Then MajorFont = New Items(Of ThemeFont)({New ThemeFont(major)})
            If minor IsNot Nothing Then MinorFont = New Items(Of ThemeFont)({New ThemeFont(minor)})
        End Sub
    End Class

    Public Class ThemeFont
        Public ReadOnly Property Name As String

        Friend Sub New(name As String)
            Me.Name = name
        End Sub
    End Class

End Namespace
