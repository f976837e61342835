' Stand-in: shape text for the stand-in Excel, Word and PowerPoint: the runs with their fonts, and the
' Office TextFrame2 / TextRange2 / Font2 / ParagraphFormat2 objects over them. Paragraph breaks are
' vbCr and line breaks vbVerticalTab, as Office gives them.
Namespace OfficeModel

    Friend Class FontInfo
        Public Name As String = "Calibri"
        Public NameFarEast As String = "Calibri"
        Public Size As Single = 11
        Public Bold, Italic As Boolean
        ''' <summary>DrawingML u value: none, sng, dbl, …</summary>
        Public Underline As String = "none"
        ''' <summary>DrawingML strike value: noStrike, sngStrike, dblStrike.</summary>
        Public Strike As String = "noStrike"
        ''' <summary>Percent; above 0 superscript, below 0 subscript.</summary>
        Public Baseline As Integer
        Public Color As Integer

        Public Function Clone() As FontInfo
            Return DirectCast(MemberwiseClone(), FontInfo)
        End Function
    End Class

    Friend Class TextRun
        Public Text As String
        Public Font As FontInfo
    End Class

    ''' <summary>A shape's text and text-frame settings, neutral of the host.</summary>
    Friend Class TextBody
        ''' <summary>The runs in order; a paragraph break is a run of vbCr.</summary>
        Public ReadOnly Runs As New List(Of TextRun)
        ''' <summary>DrawingML algn of each paragraph (l, ctr, r, just, dist, …).</summary>
        Public ReadOnly ParagraphAligns As New List(Of String)
        Public MarginLeft As Single = 7.2F
        Public MarginRight As Single = 7.2F
        Public MarginTop As Single = 3.6F
        Public MarginBottom As Single = 3.6F
        ''' <summary>DrawingML bodyPr anchor (t, ctr, b, just, dist), anchorCtr and vert.</summary>
        Public Anchor As String = "t"
        Public AnchorCenter As Boolean
        Public Vert As String = "horz"

        Public ReadOnly Property Text As String
            Get
                Return String.Concat(Runs.Select(Function(r) r.Text))
            End Get
        End Property

        ''' <summary>MsoTextOrientation: 1 horizontal, 2 upward, 3 downward, 4 vertical far east, 5 vertical.</summary>
        Public ReadOnly Property Orientation As Integer
            Get
                Select Case Vert
                    Case "vert270" : Return 2
                    Case "vert" : Return 3
                    Case "eaVert", "mongolianVert" : Return 4
                    Case "wordArtVert", "wordArtVertRtl" : Return 5
                    Case Else : Return 1
                End Select
            End Get
        End Property

        ''' <summary>The font of the character at 0-based position pos (the last run's past the end).</summary>
        Public Function FontAt(pos As Integer) As FontInfo
            Dim at = 0
            For Each r In Runs
                at += r.Text.Length
                If pos < at Then Return r.Font
            Next
            Return If(Runs.Count > 0, Runs(Runs.Count - 1).Font, New FontInfo)
        End Function

        ''' <summary>The DrawingML alignment of the paragraph holding 0-based position pos.</summary>
        Public Function AlignAt(pos As Integer) As String
            Dim para = Text.Substring(0, Math.Min(pos, Text.Length)).Count(Function(c) c = vbCr)
            Return If(para < ParagraphAligns.Count, ParagraphAligns(para), "l")
        End Function
    End Class

    Public Class TextFrame2
        Friend ReadOnly Body As TextBody

        Friend Sub New(body As TextBody)
            Me.Body = body
        End Sub

        Public ReadOnly Property HasText As Integer
            Get
                Return If(Body.Text = "", 0, -1)
            End Get
        End Property

        Public ReadOnly Property TextRange As TextRange2
            Get
                Return New TextRange2(Body, 0, Body.Text.Length)
            End Get
        End Property

        Public ReadOnly Property MarginBottom As Single
            Get
                Return Body.MarginBottom
            End Get
        End Property

        Public ReadOnly Property MarginLeft As Single
            Get
                Return Body.MarginLeft
            End Get
        End Property

        Public ReadOnly Property MarginRight As Single
            Get
                Return Body.MarginRight
            End Get
        End Property

        Public ReadOnly Property MarginTop As Single
            Get
                Return Body.MarginTop
            End Get
        End Property

        Public ReadOnly Property Orientation As Integer
            Get
                Return Body.Orientation
            End Get
        End Property

        ''' <summary>MsoHorizontalAnchor: 1 none, 2 center.</summary>
        Public ReadOnly Property HorizontalAnchor As Integer
            Get
                Return If(Body.AnchorCenter, 2, 1)
            End Get
        End Property

        ''' <summary>MsoVerticalAnchor: 1 top, 3 middle, 4 bottom.</summary>
        Public ReadOnly Property VerticalAnchor As Integer
            Get
                Return If(Body.Anchor = "ctr", 3, If(Body.Anchor = "b", 4, 1))
            End Get
        End Property
    End Class

    ''' <summary>A stretch of a shape's text: 0-based start and length.</summary>
    Public Class TextRange2
        Private ReadOnly mBody As TextBody
        Private ReadOnly mStart, mLength As Integer

        Friend Sub New(body As TextBody, start As Integer, length As Integer)
            mBody = body
            mStart = start
            mLength = length
        End Sub

        Public ReadOnly Property Text As String
            Get
                Return mBody.Text.Substring(mStart, mLength)
            End Get
        End Property

        Public ReadOnly Property Length As Integer
            Get
                Return mLength
            End Get
        End Property

        ''' <summary>1-based Start within this range; Length defaults to the rest.</summary>
        Public Function Characters(Optional Start As Integer = 1, Optional Length As Integer = -1) As TextRange2
            Dim from = Math.Min(Start - 1, mLength)
            Return New TextRange2(mBody, mStart + from, If(Length < 0, mLength - from, Math.Min(Length, mLength - from)))
        End Function

        ''' <summary>Paragraph Start (1-based) and Length paragraphs on; each paragraph keeps its vbCr except the last.</summary>
        Public Function Paragraphs(Optional Start As Integer = 1, Optional Length As Integer = 1) As TextRange2
            Dim bounds As New List(Of Integer) From {0}
            Dim t = Text
            For i = 0 To mLength - 1
                If t(i) = vbCr Then bounds.Add(i + 1)
            Next
            bounds.Add(mLength)
            Dim first = Math.Min(Start - 1, bounds.Count - 2)
            Dim last = Math.Min(first + Length, bounds.Count - 1)
            Return New TextRange2(mBody, mStart + bounds(first), bounds(last) - bounds(first))
        End Function

        Public ReadOnly Property ParagraphFormat As ParagraphFormat2
            Get
                Return New ParagraphFormat2(mBody.AlignAt(mStart))
            End Get
        End Property

        Public ReadOnly Property Font As Font2
            Get
                Return New Font2(mBody.FontAt(mStart))
            End Get
        End Property

        ''' <summary>Puts the text and a closing paragraph mark on the stand-in clipboard.</summary>
        Public Sub Copy()
            StandInClipboard.SetText(Text & vbCr)
        End Sub
    End Class

    Public Class ParagraphFormat2
        Private ReadOnly mAlign As String

        Friend Sub New(align As String)
            mAlign = align
        End Sub

        ''' <summary>MsoParagraphAlignment: 1 left, 2 center, 3 right, 4 justify, 5 distribute, 6 Thai, 7 justify low.</summary>
        Public ReadOnly Property Alignment As Integer
            Get
                Return Array.IndexOf({"l", "ctr", "r", "just", "dist", "thaiDist", "justLow"}, mAlign) + 1
            End Get
        End Property
    End Class

    Public Class Font2
        Private ReadOnly mFont As FontInfo

        Friend Sub New(font As FontInfo)
            mFont = font
        End Sub

        Public ReadOnly Property Bold As Integer
            Get
                Return If(mFont.Bold, -1, 0)
            End Get
        End Property

        Public ReadOnly Property Italic As Integer
            Get
                Return If(mFont.Italic, -1, 0)
            End Get
        End Property

        Public ReadOnly Property NameAscii As String
            Get
                Return mFont.Name
            End Get
        End Property

        Public ReadOnly Property NameFarEast As String
            Get
                Return mFont.NameFarEast
            End Get
        End Property

        Public ReadOnly Property Size As Single
            Get
                Return mFont.Size
            End Get
        End Property

        Public ReadOnly Property Subscript As Integer
            Get
                Return If(mFont.Baseline < 0, -1, 0)
            End Get
        End Property

        Public ReadOnly Property Superscript As Integer
            Get
                Return If(mFont.Baseline > 0, -1, 0)
            End Get
        End Property

        Public ReadOnly Property StrikeThrough As Integer
            Get
                Return If(mFont.Strike = "sngStrike", -1, 0)
            End Get
        End Property

        Public ReadOnly Property DoubleStrikeThrough As Integer
            Get
                Return If(mFont.Strike = "dblStrike", -1, 0)
            End Get
        End Property

        ''' <summary>MsoTextUnderlineType 0..17, in the order of the DrawingML u values.</summary>
        Public ReadOnly Property UnderlineStyle As Integer
            Get
                Return Math.Max(0, Array.IndexOf({"none", "words", "sng", "dbl", "heavy", "dotted", "dottedHeavy", "dash",
                    "dashHeavy", "dashLong", "dashLongHeavy", "dotDash", "dotDashHeavy", "dotDotDash", "dotDotDashHeavy",
                    "wavy", "wavyHeavy", "wavyDbl"}, mFont.Underline))
            End Get
        End Property

        Public ReadOnly Property Fill As FillFormat
            Get
                Dim f As New FillFormat
                f.ForeColor.RGB = mFont.Color
                Return f
            End Get
        End Property
    End Class

End Namespace
