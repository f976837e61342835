' Stand-in: a Word page as the add-in walks it: its rectangles (the text area with its inline shapes,
' and one rectangle per floating shape anchored on the page), their ranges, and inline shapes.
Imports HostStandIns.OfficeModel

Namespace Word

    Public Class Page
        Private ReadOnly mDoc As Document
        Private ReadOnly mNumber As Integer

        Friend Sub New(doc As Document, number As Integer)
            mDoc = doc
            mNumber = number
        End Sub

        ''' <summary>The text rectangle inside the margins, then a shape rectangle per floating shape of the page, in Z-order.</summary>
        Public ReadOnly Property Rectangles As List(Of Rectangle)
            Get
                Dim ps = mDoc.PageSetup
                Dim list As New List(Of Rectangle) From {New Rectangle(0, New Range(mDoc, mNumber, Nothing, Nothing),
                    New System.Drawing.RectangleF(ps.LeftMargin, ps.TopMargin, ps.PageWidth - ps.LeftMargin - ps.RightMargin, ps.PageHeight - ps.TopMargin - ps.BottomMargin))}
                For Each s In mDoc.Shapes.mItems.Where(Function(x) x.PageNumber = mNumber)
                    list.Add(New Rectangle(1, New Range(mDoc, mNumber, s, Nothing), Bounds(s)))
                Next
                Return list
            End Get
        End Property

        ''' <summary>
        ''' The page box a shape covers: its frame turned by its rotation, and for a callout widened to
        ''' its handles, the adjustment pairs (X, Y) taken as fractions of the frame as the Word editor reads them.
        ''' </summary>
        Private Shared Function Bounds(s As Shape) As System.Drawing.RectangleF
            Dim a = s.Rotation * Math.PI / 180
            Dim w = CSng(Math.Abs(s.Width * Math.Cos(a)) + Math.Abs(s.Height * Math.Sin(a)))
            Dim h = CSng(Math.Abs(s.Width * Math.Sin(a)) + Math.Abs(s.Height * Math.Cos(a)))
            Dim box As New System.Drawing.RectangleF(s.Left + (s.Width - w) / 2, s.Top + (s.Height - h) / 2, w, h)
            Dim v = s.Adjustments.Values
            If (s.Type = 2 OrElse (s.AutoShapeType >= 105 AndAlso s.AutoShapeType <= 108)) AndAlso v.Count Mod 2 = 0 Then
                For i = 1 To v.Count - 1 Step 2
                    box = System.Drawing.RectangleF.Union(box, New System.Drawing.RectangleF(s.Left + v(i - 1) * s.Width, s.Top + v(i) * s.Height, 0, 0))
                Next
            End If
            Return box
        End Function
    End Class

    ''' <summary>WdRectangleType 0 text, 1 shape; the bounds are whole points from the page's top left.</summary>
    Public Class Rectangle
        Public ReadOnly Property RectangleType As Integer
        Public ReadOnly Property Range As Range
        Public ReadOnly Property Left As Integer
        Public ReadOnly Property Top As Integer
        Public ReadOnly Property Width As Integer
        Public ReadOnly Property Height As Integer

        Friend Sub New(type As Integer, range As Range, bounds As System.Drawing.RectangleF)
            RectangleType = type
            Me.Range = range
            Left = CInt(bounds.Left) : Top = CInt(bounds.Top) : Width = CInt(bounds.Width) : Height = CInt(bounds.Height)
        End Sub
    End Class

    ''' <summary>A page's text, one floating shape's anchor, or one inline shape.</summary>
    Public Class Range
        Private ReadOnly mDoc As Document
        Private ReadOnly mPage As Integer
        Private ReadOnly mShape As Shape
        Private ReadOnly mInline As InlineShape

        Friend Sub New(doc As Document, page As Integer, shape As Shape, inline As InlineShape)
            mDoc = doc
            mPage = page
            mShape = shape
            mInline = inline
        End Sub

        Public ReadOnly Property ShapeRange As ShapeRange
            Get
                Return If(mShape Is Nothing, Nothing, New ShapeRange(New List(Of Shape) From {mShape}))
            End Get
        End Property

        Public ReadOnly Property InlineShapes As Items(Of InlineShape)
            Get
                Return New Items(Of InlineShape)(mDoc.Inlines.Where(Function(i) i.PageNumber = mPage AndAlso mShape Is Nothing))
            End Get
        End Property

        Public ReadOnly Property PageSetup As PageSetup
            Get
                Return mDoc.PageSetup
            End Get
        End Property

        ''' <summary>WdInformation of an inline shape's range: 3 the page number, 5 left and 6 top on the page in points.</summary>
        Public Function Information(Type As Integer) As Object
            Select Case Type
                Case 3 : Return mPage
                Case 5 : Return mInline.Left
                Case 6 : Return mInline.Top
                Case Else : Throw New ArgumentException("The information type is not supported.")
            End Select
        End Function

        ''' <summary>Puts the inline shape on the stand-in clipboard.</summary>
        Public Sub Copy()
            StandInClipboard.SetShapes({New ClipShape With {.Name = mInline.Name, .Left = mInline.Left, .Top = mInline.Top, .Width = mInline.Width, .Height = mInline.Height}})
        End Sub
    End Class

    ''' <summary>WdInlineShapeType: 3 picture, 12 chart, 14 canvas, 15 SmartArt.</summary>
    Public Class InlineShape
        Private ReadOnly mDoc As Document
        Public Property Type As Integer
        Public Property Width As Single
        Public Property Height As Single
        Friend Name As String
        Friend Left, Top As Single
        Friend PageNumber As Integer

        Friend Sub New(doc As Document)
            mDoc = doc
        End Sub

        Public ReadOnly Property Range As Range
            Get
                Return New Range(mDoc, PageNumber, Nothing, Me)
            End Get
        End Property
    End Class

End Namespace
