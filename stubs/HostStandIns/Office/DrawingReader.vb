' Stand-in: reads DrawingML shapes (the a: properties inside xdr:, p: or wps: shape elements of an
' OpenXml part) into the shared shape model for the stand-in Excel, Word and PowerPoint, and maps
' preset geometries to MsoAutoShapeType numbers. EMU / 12700 gives points.
Imports System.Globalization
Imports DocumentFormat.OpenXml

Namespace OfficeModel

    ''' <summary>Namespace-neutral look-ups on OpenXml elements by local name.</summary>
    Friend Module Dml
        Public Function Kid(el As OpenXmlElement, name As String) As OpenXmlElement
            Return el?.ChildElements.FirstOrDefault(Function(e) e.LocalName = name)
        End Function

        Public Function First(el As OpenXmlElement, name As String) As OpenXmlElement
            Return el?.Descendants().FirstOrDefault(Function(e) e.LocalName = name)
        End Function

        Public Function Attr(el As OpenXmlElement, name As String) As String
            If el Is Nothing Then Return Nothing
            Return el.GetAttributes().FirstOrDefault(Function(a) a.LocalName = name).Value
        End Function

        Public Function Flag(el As OpenXmlElement, name As String) As Boolean
            Dim v = Attr(el, name)
            Return v = "1" OrElse v = "true"
        End Function

        Public Function Num(value As String) As Double
            Return If(value Is Nothing, 0, Double.Parse(value, CultureInfo.InvariantCulture))
        End Function

        Public Function Emu(value As String) As Single
            Return CSng(Num(value) / 12700)
        End Function

        ''' <summary>"RRGGBB" as R + 256·G + 65536·B.</summary>
        Public Function FromHex(hex As String) As Integer
            Dim v = Convert.ToInt32(hex, 16)
            Return (v >> 16) + (v And &HFF00) + ((v And 255) << 16)
        End Function
    End Module

    Friend Module Presets
        ''' <summary>Preset geometry of MsoAutoShapeType n at index n-1; "-" where no preset matches.</summary>
        Private ReadOnly mNames As String() = ("rect parallelogram trapezoid diamond roundRect octagon triangle rtTriangle " &
            "ellipse hexagon plus pentagon can cube bevel foldedCorner smileyFace donut noSmoking blockArc heart " &
            "lightningBolt sun moon arc bracketPair bracePair plaque leftBracket rightBracket leftBrace rightBrace " &
            "rightArrow leftArrow upArrow downArrow leftRightArrow upDownArrow quadArrow leftRightUpArrow bentArrow " &
            "uturnArrow leftUpArrow bentUpArrow curvedRightArrow curvedLeftArrow curvedUpArrow curvedDownArrow " &
            "stripedRightArrow notchedRightArrow homePlate chevron rightArrowCallout leftArrowCallout upArrowCallout " &
            "downArrowCallout leftRightArrowCallout upDownArrowCallout quadArrowCallout circularArrow flowChartProcess " &
            "flowChartAlternateProcess flowChartDecision flowChartInputOutput flowChartPredefinedProcess " &
            "flowChartInternalStorage flowChartDocument flowChartMultidocument flowChartTerminator flowChartPreparation " &
            "flowChartManualInput flowChartManualOperation flowChartConnector flowChartOffpageConnector " &
            "flowChartPunchedCard flowChartPunchedTape flowChartSummingJunction flowChartOr flowChartCollate " &
            "flowChartSort flowChartExtract flowChartMerge flowChartOnlineStorage flowChartDelay flowChartMagneticTape " &
            "flowChartMagneticDisk flowChartMagneticDrum flowChartDisplay irregularSeal1 irregularSeal2 star4 star5 " &
            "star8 star16 star24 star32 ribbon2 ribbon ellipseRibbon2 ellipseRibbon verticalScroll horizontalScroll " &
            "wave doubleWave wedgeRectCallout wedgeRoundRectCallout wedgeEllipseCallout cloudCallout - borderCallout1 " &
            "borderCallout2 borderCallout3 - accentCallout1 accentCallout2 accentCallout3 - callout1 callout2 callout3 " &
            "- accentBorderCallout1 accentBorderCallout2 accentBorderCallout3 actionButtonBlank actionButtonHome " &
            "actionButtonHelp actionButtonInformation actionButtonBackPrevious actionButtonForwardNext " &
            "actionButtonBeginning actionButtonEnd actionButtonReturn actionButtonDocument actionButtonSound " &
            "actionButtonMovie - - flowChartOfflineStorage leftRightRibbon diagStripe pie nonIsoscelesTrapezoid " &
            "decagon heptagon dodecagon star6 star7 star10 star12 round1Rect round2SameRect round2DiagRect " &
            "snipRoundRect snip1Rect snip2SameRect snip2DiagRect frame halfFrame teardrop chord corner mathPlus " &
            "mathMinus mathMultiply mathDivide mathEqual mathNotEqual cornerTabs squareTabs plaqueTabs gear6 gear9 " &
            "funnel pieWedge leftCircularArrow leftRightCircularArrow swooshArrow cloud chartX chartStar chartPlus " &
            "lineInv").Split(" "c)

        ''' <summary>-2 for a preset with no MsoAutoShapeType (lines, connectors).</summary>
        Public Function NumberOf(prst As String) As Integer
            Dim i = Array.IndexOf(mNames, prst)
            Return If(i < 0 OrElse prst = "-", -2, i + 1)
        End Function

        Public Function PresetOf(number As Integer) As String
            Return If(number >= 1 AndAlso number <= mNames.Length, mNames(number - 1), "")
        End Function

        ''' <summary>The line callouts, which Office reports as Type 2 (callout).</summary>
        Public Function IsLineCallout(prst As String) As Boolean
            Return prst Like "*allout[123]"
        End Function

        ''' <summary>The preset's adjustments before any a:avLst value, as fractions (1/100000 of the file's).</summary>
        Public Function DefaultAdjustments(prst As String) As Single()
            Dim v As String
            Select Case True
                Case prst = "wedgeRoundRectCallout" : v = "-20833 62500 16667"
                Case prst Like "wedge*Callout", prst = "cloudCallout" : v = "-20833 62500"
                Case prst Like "*allout1" : v = "18750 -8333 112500 -38333"
                Case prst Like "*allout2" : v = "18750 -8333 18750 -16667 112500 -46667"
                Case prst Like "*allout3" : v = "18750 -8333 18750 -16667 100000 -16667 112963 -8333"
                Case Else : Return {}
            End Select
            Return v.Split(" "c).Select(Function(x) CSng(Num(x) / 100000)).ToArray()
        End Function
    End Module

    ''' <summary>Reads shape elements with one document theme's colours, line widths and minor font.</summary>
    Friend Class DrawingReader
        Private ReadOnly mScheme As New Dictionary(Of String, Integer)
        Private mLineWidths As New List(Of Single) From {0.75F, 2, 3}
        Private mMinorFont As String = "Calibri"
        ''' <summary>Size of text whose runs give none (Excel 11, PowerPoint 18).</summary>
        Public DefaultFontSize As Single = 11

        ''' <summary>theme is the a:theme root, or Nothing for the Office default colours.</summary>
        Public Sub New(theme As OpenXmlElement)
            Dim t = ("dk1 000000 lt1 FFFFFF dk2 1F497D lt2 EEECE1 accent1 4F81BD accent2 C0504D accent3 9BBB59 " &
                     "accent4 8064A2 accent5 4BACC6 accent6 F79646 hlink 0000FF folHlink 800080").Split(" "c)
            For i = 0 To t.Length - 1 Step 2
                mScheme(t(i)) = FromHex(t(i + 1))
            Next
            Dim scheme = First(theme, "clrScheme")
            If scheme IsNot Nothing Then
                For Each c In scheme.ChildElements
                    Dim v = c.FirstChild
                    If v IsNot Nothing Then mScheme(c.LocalName) = FromHex(If(Attr(v, "lastClr"), Attr(v, "val")))
                Next
            End If
            Dim lines = First(theme, "lnStyleLst")
            If lines IsNot Nothing Then mLineWidths = lines.ChildElements.Select(Function(l) Emu(Attr(l, "w"))).ToList()
            Dim latin = Attr(Kid(First(theme, "minorFont"), "latin"), "typeface")
            If latin IsNot Nothing Then mMinorFont = latin
        End Sub

        ''' <summary>The element itself when it is a shape, the chosen content of an mc:AlternateContent, else Nothing.</summary>
        Public Shared Function ShapeElement(el As OpenXmlElement) As OpenXmlElement
            Select Case el.LocalName
                Case "sp", "cxnSp", "grpSp", "pic", "graphicFrame", "wsp", "wgp" : Return el
                Case "AlternateContent"
                    ' The first mc:Choice is always taken when there is one, while Office takes a
                    ' Choice only if it supports the namespaces in its Requires attribute, and
                    ' otherwise uses the Fallback.
                    Dim choice = If(Kid(el, "Choice"), Kid(el, "Fallback"))
                    Return choice?.ChildElements.Select(Function(c) ShapeElement(c)).FirstOrDefault(Function(c) c IsNot Nothing)
                Case Else : Return Nothing
            End Select
        End Function

        ''' <summary>Reads one shape element into a new shape of owner (the caller appends it).</summary>
        Public Function ReadShape(el As OpenXmlElement, owner As Shapes) As Shape
            Dim s As New Shape(owner)
            Dim nv = First(el, "cNvPr")
            s.Name = Attr(nv, "name")
            s.ID = CInt(Num(Attr(nv, "id")))
            s.Hidden = Flag(nv, "hidden")
            Dim sp = If(Kid(el, "spPr"), Kid(el, "grpSpPr"))
            Dim xfrm = If(Kid(sp, "xfrm"), Kid(el, "xfrm"))
            Dim off = Kid(xfrm, "off"), ext = Kid(xfrm, "ext")
            s.Left = Emu(Attr(off, "x")) : s.Top = Emu(Attr(off, "y"))
            s.Width = Emu(Attr(ext, "cx")) : s.Height = Emu(Attr(ext, "cy"))
            s.Rotation = CSng(Num(Attr(xfrm, "rot")) / 60000)
            s.HorizontalFlip = If(Flag(xfrm, "flipH"), -1, 0)
            s.VerticalFlip = If(Flag(xfrm, "flipV"), -1, 0)
            Dim prst = Attr(Kid(sp, "prstGeom"), "prst")
            s.AutoShapeType = Presets.NumberOf(prst)
            Select Case el.LocalName
                Case "grpSp", "wgp"
                    s.Type = 6
                    s.Items = New Shapes(owner.Host)
                    For Each c In el.ChildElements.Select(Function(e) ShapeElement(e)).Where(Function(e) e IsNot Nothing)
                        s.Items.AddItem(ReadShape(c, s.Items))
                    Next
                    ' Members are placed in the group's child space (chOff/chExt); map them to the outer space.
                    Dim chOff = Kid(xfrm, "chOff"), chExt = Kid(xfrm, "chExt")
                    Dim sx = If(Num(Attr(chExt, "cx")) = 0, 1, s.Width / Emu(Attr(chExt, "cx")))
                    Dim sy = If(Num(Attr(chExt, "cy")) = 0, 1, s.Height / Emu(Attr(chExt, "cy")))
                    For Each c In s.Items.mItems
                        Place(c, s.Left - Emu(Attr(chOff, "x")) * sx, s.Top - Emu(Attr(chOff, "y")) * sy, sx, sy)
                    Next
                    Return s
                Case "pic" : s.Type = 13
                Case "graphicFrame"
                    Dim uri = If(Attr(First(el, "graphicData"), "uri"), "")
                    s.Type = If(uri.EndsWith("/chart"), 3, If(uri.EndsWith("/diagram"), 24, If(uri.EndsWith("/table"), 19, 7)))
                Case Else
                    Dim custom = Kid(sp, "custGeom") IsNot Nothing
                    If custom Then s.AutoShapeType = 138
                    s.Type = If(custom, 5, If(prst = "line", 9, If(Presets.IsLineCallout(prst), 2, If(Flag(First(el, "cNvSpPr"), "txBox"), 17, 1))))
                    If el.LocalName = "cxnSp" OrElse Kid(el, "cNvCnPr") IsNot Nothing Then
                        s.Connector = -1
                        s.ConnectorFormat.Type = If(prst Like "bent*", 2, If(prst Like "curved*", 3, 1))
                        s.ConnectorFormat.BeginID = CInt(Num(Attr(First(el, "stCxn"), "id")))
                        s.ConnectorFormat.EndID = CInt(Num(Attr(First(el, "endCxn"), "id")))
                    End If
            End Select
            Dim style = Kid(el, "style")
            ReadLine(s.Line, Kid(sp, "ln"), Kid(style, "lnRef"))
            ReadFill(s.Fill, sp, Kid(style, "fillRef"))
            ReadText(s.Text, Kid(el, "txBody"), Kid(style, "fontRef"))
            ' Only callout presets get default adjustments, so any other preset with no a:avLst
            ' leaves Adjustments empty, while Office reports the preset's default values (a
            ' roundRect gives one).
            s.Adjustments.Values.AddRange(Presets.DefaultAdjustments(prst))
            Dim avLst = Kid(Kid(sp, "prstGeom"), "avLst")
            If avLst IsNot Nothing Then
                For Each gd In avLst.ChildElements
                    Dim index = System.Math.Max(1, CInt(Val(Attr(gd, "name").Replace("adj", "")))) - 1
                    While s.Adjustments.Values.Count <= index
                        s.Adjustments.Values.Add(0)
                    End While
                    s.Adjustments.Values(index) = CSng(Num(Attr(gd, "fmla").Replace("val ", "")) / 100000)
                Next
            End If
            Return s
        End Function

        Private Shared Sub Place(s As Shape, ox As Single, oy As Single, sx As Single, sy As Single)
            s.Left = ox + s.Left * sx : s.Top = oy + s.Top * sy
            s.Width *= sx : s.Height *= sy
            If s.Items IsNot Nothing Then
                For Each c In s.Items.mItems
                    Place(c, ox, oy, sx, sy)
                Next
            End If
        End Sub

        ''' <summary>Glues connector ends to the shapes whose drawing ids they name; new shapes get ids past them all.</summary>
        Public Shared Sub Finish(top As Shapes)
            Dim all As New List(Of Shape)
            Collect(top, all)
            For Each s In all
                Dim f = s.ConnectorFormat
                If f.BeginID <> 0 Then f.BeginConnectedShape = all.FirstOrDefault(Function(t) t.ID = f.BeginID)
                If f.EndID <> 0 Then f.EndConnectedShape = all.FirstOrDefault(Function(t) t.ID = f.EndID)
            Next
            top.NextID = all.Select(Function(t) t.ID).DefaultIfEmpty(0).Max() + 1
        End Sub

        Private Shared Sub Collect(shapes As Shapes, all As List(Of Shape))
            For Each s In shapes.mItems
                all.Add(s)
                If s.Items IsNot Nothing Then Collect(s.Items, all)
            Next
        End Sub

        Private Sub ReadLine(line As LineFormat, ln As OpenXmlElement, lnRef As OpenXmlElement)
            Dim alpha As Single = 1
            Dim idx = CInt(Num(Attr(lnRef, "idx")))
            Dim color = ColorIn(Kid(ln, "solidFill"), alpha)
            If color < 0 AndAlso Kid(ln, "noFill") Is Nothing AndAlso idx > 0 Then color = ColorIn(lnRef, alpha)
            line.Visible = If(color < 0, 0, -1)
            line.ForeColor.RGB = System.Math.Max(color, 0)
            line.Transparency = 1 - alpha
            line.Weight = If(Attr(ln, "w") IsNot Nothing, Emu(Attr(ln, "w")), If(idx > 0 AndAlso idx <= mLineWidths.Count, mLineWidths(idx - 1), 0.75F))
            line.Style = Pick(Attr(ln, "cmpd"), {"sng", "dbl", "thinThick", "thickThin", "tri"}, 1)
            line.DashStyle = Pick(Attr(Kid(ln, "prstDash"), "val"), {"solid", "sysDot", "dot", "dash", "dashDot", "sysDashDotDot",
                "lgDash", "lgDashDot", "lgDashDotDot", "sysDash", "-", "sysDashDot"}, 1)
            Dim heads = {"none", "triangle", "arrow", "stealth", "diamond", "oval"}, sizes = {"sm", "med", "lg"}
            Dim head = Kid(ln, "headEnd"), tail = Kid(ln, "tailEnd")
            line.BeginArrowheadStyle = Pick(Attr(head, "type"), heads, 1)
            line.BeginArrowheadWidth = Pick(Attr(head, "w"), sizes, 2)
            line.BeginArrowheadLength = Pick(Attr(head, "len"), sizes, 2)
            line.EndArrowheadStyle = Pick(Attr(tail, "type"), heads, 1)
            line.EndArrowheadWidth = Pick(Attr(tail, "w"), sizes, 2)
            line.EndArrowheadLength = Pick(Attr(tail, "len"), sizes, 2)
        End Sub

        Private Sub ReadFill(fill As FillFormat, sp As OpenXmlElement, fillRef As OpenXmlElement)
            Dim alpha As Single = 1, color = -1
            Dim kind = sp?.ChildElements.FirstOrDefault(Function(e) e.LocalName.EndsWith("Fill"))
            Select Case kind?.LocalName
                Case "solidFill" : color = ColorIn(kind, alpha)
                Case "gradFill" : fill.Type = 3 : color = ColorIn(First(kind, "gs"), alpha)
                Case "pattFill" : fill.Type = 2 : color = ColorIn(Kid(kind, "fgClr"), alpha)
                Case "blipFill" : fill.Type = 6 : color = 0
                Case Nothing
                    ' Only the colour of the theme reference is read, not the theme's fill style
                    ' list, which can hold gradients, so Type is not set here even where Office
                    ' would report a gradient fill.
                    If Num(Attr(fillRef, "idx")) > 0 Then color = ColorIn(fillRef, alpha)
            End Select
            fill.Visible = If(color < 0, 0, -1)
            fill.ForeColor.RGB = System.Math.Max(color, 0)
            fill.Transparency = 1 - alpha
        End Sub

        ''' <summary>Reads txBody's a:bodyPr and a:p paragraphs (the stand-in Word passes a wps:wsp for its a:bodyPr alone).</summary>
        Friend Sub ReadText(body As TextBody, txBody As OpenXmlElement, fontRef As OpenXmlElement)
            If txBody Is Nothing Then Return
            ' The fontRef's colour is used but not its idx, so text always starts in the theme's
            ' minor font, even where Office would start it in the major font.
            Dim base As New FontInfo With {.Name = mMinorFont, .NameFarEast = mMinorFont, .Size = DefaultFontSize, .Color = System.Math.Max(0, ColorIn(fontRef))}
            Dim pr = Kid(txBody, "bodyPr")
            body.MarginLeft = If(Attr(pr, "lIns") Is Nothing, body.MarginLeft, Emu(Attr(pr, "lIns")))
            body.MarginRight = If(Attr(pr, "rIns") Is Nothing, body.MarginRight, Emu(Attr(pr, "rIns")))
            body.MarginTop = If(Attr(pr, "tIns") Is Nothing, body.MarginTop, Emu(Attr(pr, "tIns")))
            body.MarginBottom = If(Attr(pr, "bIns") Is Nothing, body.MarginBottom, Emu(Attr(pr, "bIns")))
            body.Anchor = If(Attr(pr, "anchor"), "t")
            body.AnchorCenter = Flag(pr, "anchorCtr")
            body.Vert = If(Attr(pr, "vert"), "horz")
            Dim paras = txBody.ChildElements.Where(Function(e) e.LocalName = "p").ToList()
            For i = 0 To paras.Count - 1
                body.ParagraphAligns.Add(If(Attr(Kid(paras(i), "pPr"), "algn"), "l"))
                For Each r In paras(i).ChildElements
                    Select Case r.LocalName
                        Case "r", "fld" : body.Runs.Add(New TextRun With {.Text = If(Kid(r, "t")?.InnerText, ""), .Font = RunFont(base, Kid(r, "rPr"))})
                        Case "br" : body.Runs.Add(New TextRun With {.Text = vbVerticalTab, .Font = RunFont(base, Kid(r, "rPr"))})
                    End Select
                Next
                If i < paras.Count - 1 Then body.Runs.Add(New TextRun With {.Text = vbCr, .Font = RunFont(base, Kid(paras(i), "endParaRPr"))})
            Next
        End Sub

        Private Function RunFont(base As FontInfo, rPr As OpenXmlElement) As FontInfo
            Dim f = base.Clone()
            If rPr Is Nothing Then Return f
            If Attr(rPr, "sz") IsNot Nothing Then f.Size = CSng(Num(Attr(rPr, "sz")) / 100)
            If Attr(rPr, "b") IsNot Nothing Then f.Bold = Flag(rPr, "b")
            If Attr(rPr, "i") IsNot Nothing Then f.Italic = Flag(rPr, "i")
            f.Underline = If(Attr(rPr, "u"), f.Underline)
            f.Strike = If(Attr(rPr, "strike"), f.Strike)
            f.Baseline = CInt(Num(Attr(rPr, "baseline")) / 1000)
            ' Theme references such as "+mn-lt" keep the theme's minor font.
            Dim latin = Attr(Kid(rPr, "latin"), "typeface"), ea = Attr(Kid(rPr, "ea"), "typeface")
            ' Major-font references such as "+mj-lt" and "+mj-ea" also keep the minor font here,
            ' while Office uses the theme's major font for them.
            If latin IsNot Nothing AndAlso Not latin.StartsWith("+") Then f.Name = latin
            If ea IsNot Nothing AndAlso Not ea.StartsWith("+") Then f.NameFarEast = ea
            Dim c = ColorIn(Kid(rPr, "solidFill"))
            If c >= 0 Then f.Color = c
            Return f
        End Function

        Private Shared Function Pick(value As String, names As String(), missing As Integer) As Integer
            Dim i = Array.IndexOf(names, value)
            Return If(i < 0, missing, i + 1)
        End Function

        ''' <summary>The colour held by a solidFill, style reference or gradient stop, or -1 when it holds none.</summary>
        Private Function ColorIn(holder As OpenXmlElement, Optional ByRef alpha As Single = 1) As Integer
            Dim c = holder?.ChildElements.FirstOrDefault(Function(e) e.LocalName.EndsWith("Clr"))
            If c Is Nothing Then Return -1
            Dim rgb = 0
            Select Case c.LocalName
                Case "srgbClr" : rgb = FromHex(Attr(c, "val"))
                Case "sysClr" : rgb = FromHex(If(Attr(c, "lastClr"), "000000"))
                Case "schemeClr"
                    Dim key = Attr(c, "val")
                    ' These four names are always mapped as in the default colour map, while
                    ' Office follows the document's own mapping, which may swap dark and light.
                    key = If(key = "tx1", "dk1", If(key = "bg1", "lt1", If(key = "tx2", "dk2", If(key = "bg2", "lt2", key))))
                    If mScheme.ContainsKey(key) Then rgb = mScheme(key)
            End Select
            For Each m In c.ChildElements
                Dim v = Num(Attr(m, "val")) / 100000
                If m.LocalName = "alpha" Then alpha = CSng(v)
                ' Other modifiers, such as satMod or hueMod, are ignored, so colours that use them
                ' come out different from Office's.
                If {"lumMod", "lumOff", "shade", "tint"}.Contains(m.LocalName) Then rgb = Modify(rgb, m.LocalName, v)
            Next
            Return rgb
        End Function

        ''' <summary>Applies a DrawingML colour modifier; lumMod/lumOff change HSL lightness, keeping hue and saturation.</summary>
        Private Shared Function Modify(rgb As Integer, kind As String, v As Double) As Integer
            Dim ch = {rgb And 255, (rgb >> 8) And 255, (rgb >> 16) And 255}.Select(Function(x) x / 255.0).ToArray()
            Select Case kind
                Case "shade" : ch = ch.Select(Function(x) x * v).ToArray()
                Case "tint" : ch = ch.Select(Function(x) 1 - (1 - x) * v).ToArray()
                Case Else
                    Dim l = (ch.Max() + ch.Min()) / 2
                    Dim nl = System.Math.Min(1, If(kind = "lumMod", l * v, l + v))
                    Dim c0 = 1 - System.Math.Abs(2 * l - 1), c1 = 1 - System.Math.Abs(2 * nl - 1)
                    ch = ch.Select(Function(x) If(c0 = 0, nl, nl + (x - l) * c1 / c0)).ToArray()
            End Select
            Dim b = ch.Select(Function(x) CInt(System.Math.Round(System.Math.Max(0, System.Math.Min(1, x)) * 255))).ToArray()
            Return b(0) + (b(1) << 8) + (b(2) << 16)
        End Function
    End Class

End Namespace
