' Stand-in: PowerPoint slides read from a .pptx with DocumentFormat.OpenXml: the slide size, and each slide's
' shapes through the shared DrawingReader, with placeholders placed from their layout or master when the slide
' gives no position.
Imports System.Runtime.InteropServices
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports P = DocumentFormat.OpenXml.Presentation
Imports HostStandIns.OfficeModel

Namespace PowerPoint

    Partial Public Class Presentation
        Friend Sub Load(path As String)
            Using doc = PresentationDocument.Open(path, False)
                Dim part = doc.PresentationPart
                Dim size = part.Presentation.SlideSize
                PageSetup.SlideWidth = Emu(Attr(size, "cx"))
                PageSetup.SlideHeight = Emu(Attr(size, "cy"))
                ' ST_SlideSizeType lists the sizes in PpSlideSizeType order; a size with no type is custom (7).
                PageSetup.SlideSize = Array.IndexOf(("screen4x3 letter A4 35mm overhead banner custom ledger A3 B4ISO B5ISO " &
                    "B4JIS B5JIS hagakiCard screen16x9 screen16x10").Split(" "c), If(Attr(size, "type"), "custom")) + 1
                Dim reader As New DrawingReader(If(part.SlideMasterParts.FirstOrDefault()?.ThemePart, part.ThemePart)?.Theme) With {.DefaultFontSize = 18}
                For Each id In part.Presentation.SlideIdList.Elements(Of P.SlideId)()
                    Dim slide As New Slide(Me)
                    slide.Load(CType(part.GetPartById(id.RelationshipId.Value), SlidePart), reader)
                    Slides.AddItem(slide)
                Next
            End Using
        End Sub
    End Class

    Public Class Slides
        Inherits Global.HostStandIns.ItemList(Of Slide)
        Private ReadOnly mPresentation As Presentation

        Friend Sub New(presentation As Presentation)
            mPresentation = presentation
        End Sub

        ''' <summary>1-based; throws for a number outside the slides.</summary>
        Default Public ReadOnly Property Item(Index As Integer) As Slide
            Get
                If Index < 1 OrElse Index > Count Then Throw New COMException(String.Format("Slides.Item : Integer out of range. {0} is not in the valid range of 1 to {1}.", Index, Count))
                Return mItems(Index - 1)
            End Get
        End Property

        ''' <summary>A new slide with no shapes at Index; Layout (12, blank, from the add-in) adds no placeholders.</summary>
        Public Function Add(Index As Integer, Layout As Integer) As Slide
            Dim slide As New Slide(mPresentation)
            mItems.Insert(Index - 1, slide)
            Return slide
        End Function
    End Class

    Public Class Slide : Implements IShapeHost
        Private ReadOnly mPresentation As Presentation
        Public ReadOnly Property Shapes As Shapes

        Friend Sub New(presentation As Presentation)
            mPresentation = presentation
            Shapes = New Shapes(Me)
        End Sub

        ''' <summary>Makes this the window's slide: no shape stays selected.</summary>
        Public Sub [Select]()
            Selection.Items.Clear()
        End Sub

        Private ReadOnly Property Selection As ShapeSelection Implements IShapeHost.Selection
            Get
                Return mPresentation.Windows(1).Selection
            End Get
        End Property

        ''' <summary>PowerPoint's TextFrame has the members of TextFrame2 that the add-in reads.</summary>
        Private Function TextFrameFor(shape As Shape) As Object Implements IShapeHost.TextFrameFor
            Return shape.TextFrame2
        End Function

        Friend Sub Load(part As SlidePart, reader As DrawingReader)
            Dim layout = part.SlideLayoutPart
            Dim inherited As OpenXmlElement() = {layout?.SlideLayout, layout?.SlideMasterPart?.SlideMaster}
            For Each el In part.Slide.CommonSlideData.ShapeTree.ChildElements.Select(Function(e) DrawingReader.ShapeElement(e)).Where(Function(e) e IsNot Nothing)
                Dim s = reader.ReadShape(el, Shapes)
                Dim ph = Kid(Kid(el.FirstChild, "nvPr"), "ph")
                If ph IsNot Nothing Then ReadPlaceholder(s, el, ph, inherited)
                Shapes.AddItem(s)
            Next
            DrawingReader.Finish(Shapes)
        End Sub

        ''' <summary>Makes s a placeholder (Type 14) holding what it was read as, placed like the layout's or
        ''' master's placeholder of the same idx (or type) when the slide gives no position.</summary>
        Private Shared Sub ReadPlaceholder(s As Shape, el As OpenXmlElement, ph As OpenXmlElement, inherited As OpenXmlElement())
            Dim type = If(Attr(ph, "type"), "obj"), idx = Attr(ph, "idx")
            Dim kinds = "title 1 body 2 ctrTitle 3 subTitle 4 obj 7 chart 8 clipArt 9 media 10 dgm 11 tbl 12 sldNum 13 hdr 14 ftr 15 dt 16 pic 18".Split(" "c)
            Dim at = Array.IndexOf(kinds, type)
            s.Placeholder = New PlaceholderFormat(If(at < 0, 7, CInt(kinds(at + 1))), s.Type)
            s.Type = 14
            If s.AutoShapeType = -2 AndAlso el.LocalName = "sp" Then s.AutoShapeType = 1
            If Kid(Kid(el, "spPr"), "xfrm") IsNot Nothing OrElse Kid(el, "xfrm") IsNot Nothing Then Return
            For Each root In inherited
                Dim match = root?.Descendants().FirstOrDefault(Function(e) e.LocalName = "ph" AndAlso
                    If(idx IsNot Nothing, Attr(e, "idx") = idx, If(Attr(e, "type"), "obj") = type))
                Dim holder = match?.Parent?.Parent?.Parent
                Dim xfrm = If(Kid(Kid(holder, "spPr"), "xfrm"), Kid(holder, "xfrm"))
                If xfrm Is Nothing Then Continue For
                Dim off = Kid(xfrm, "off"), ext = Kid(xfrm, "ext")
                s.Left = Emu(Attr(off, "x")) : s.Top = Emu(Attr(off, "y"))
                s.Width = Emu(Attr(ext, "cx")) : s.Height = Emu(Attr(ext, "cy"))
                Return
            Next
        End Sub
    End Class

End Namespace
