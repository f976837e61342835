''' <summary>
''' A source shape's outline as the Office program reports it, with the Visio arrow and line
''' pattern numbers it maps to.
''' </summary>
Public Class LineData
    ''' <summary>
    ''' Each enum keeps the Office numbering for its name, with -2 for a mixed value; a property of
    ''' these types can hold any number the program reports, named or not.
    ''' </summary>
    Public Enum MsoArrowheadLength
        msoArrowheadLengthMixed = -2
        msoArrowheadShort = 1
        msoArrowheadLengthMedium = 2
        msoArrowheadLong = 3
    End Enum

    Public Enum MsoArrowheadStyle
        msoArrowheadStyleMixed = -2
        msoArrowheadNone = 1
        msoArrowheadTriangle = 2
        msoArrowheadOpen = 3
        msoArrowheadStealth = 4
        msoArrowheadDiamond = 5
        msoArrowheadOval = 6
    End Enum

    Public Enum MsoArrowheadWidth
        msoArrowheadWidthMixed = -2
        msoArrowheadNarrow = 1
        msoArrowheadWidthMedium = 2
        msoArrowheadWide = 3
    End Enum

    Public Enum MsoLineDashStyle
        msoLineDashStyleMixed = -2
        msoLineSolid = 1
        msoLineSquareDot = 2
        msoLineRoundDot = 3
        msoLineDash = 4
        msoLineDashDot = 5
        msoLineDashDotDot = 6
        msoLineLongDash = 7
        msoLineLongDashDot = 8
        msoLineLongDashDotDot = 9
        msoLineSysDash = 10
        msoLineSysDot = 11
        msoLineSysDashDot = 12
    End Enum

    ''' <summary>
    ''' Only the mixed value has a name; any other pattern number is kept as a plain value of this
    ''' type.
    ''' </summary>
    Public Enum MsoPatternType
        msoPatternMixed = -2
    End Enum

    Public Enum MsoLineStyle
        msoLineStyleMixed = -2
        msoLineSingle = 1
        msoLineThinThin = 2
        msoLineThinThick = 3
        msoLineThickThin = 4
        msoLineThickBetweenThin = 5
    End Enum

    ''' <summary>
    ''' The lengths and widths of both arrowheads are stored, but VisioBeginArrow and VisioEndArrow
    ''' depend on the style alone.
    ''' </summary>
    Public Property BeginArrowheadLength As MsoArrowheadLength
    Public Property BeginArrowheadStyle As MsoArrowheadStyle
    Public Property BeginArrowheadWidth As MsoArrowheadWidth
    Public Property EndArrowheadLength As MsoArrowheadLength
    Public Property EndArrowheadStyle As MsoArrowheadStyle
    Public Property EndArrowheadWidth As MsoArrowheadWidth
    ''' <summary>
    ''' DashStyle alone decides VisioLinePattern; Style (single or double lines) is not read by it.
    ''' </summary>
    Public Property DashStyle As MsoLineDashStyle
    ''' <summary>
    ''' Office colour: red in the low byte, blue in the high byte.
    ''' </summary>
    Public Property ForeColorRGB As Integer
    Public Property Pattern As MsoPatternType
    Public Property Style As MsoLineStyle
    Public Property Transparency As Single
    Public Property Visible As Boolean
    ''' <summary>
    ''' In points.
    ''' </summary>
    Public Property Weight As Single

    ''' <summary>
    ''' Visio BeginArrow for BeginArrowheadStyle; 0 for none.
    ''' </summary>
    Public ReadOnly Property VisioBeginArrow As Integer
        Get
            ' Both ends share toVisioArrow, so a style maps to the same Visio number at either
            ' end.
            Return toVisioArrow(Me.BeginArrowheadStyle)
        End Get
    End Property

    ''' <summary>
    ''' Visio EndArrow for EndArrowheadStyle; 0 for none.
    ''' </summary>
    Public ReadOnly Property VisioEndArrow As Integer
        Get
            Return toVisioArrow(Me.EndArrowheadStyle)
        End Get
    End Property

    ''' <summary>
    ''' Visio LinePattern for DashStyle; 1 (solid) for solid, mixed and unknown styles.
    ''' </summary>
    Public ReadOnly Property VisioLinePattern As Integer
        Get
            ' Several Office styles fold into one Visio pattern: msoLineSysDash (10) gives 2 like
            ' msoLineDash (4), and msoLineSysDashDot (12) gives 4 like msoLineDashDot (5).
            Select Case Me.DashStyle
                Case MsoLineDashStyle.msoLineDash, MsoLineDashStyle.msoLineSysDash
                    Return 2
                Case MsoLineDashStyle.msoLineRoundDot, MsoLineDashStyle.msoLineSysDot
                    Return 3
                Case MsoLineDashStyle.msoLineDashDot, MsoLineDashStyle.msoLineSysDashDot
                    Return 4
                Case MsoLineDashStyle.msoLineDashDotDot
                    Return 5
                Case MsoLineDashStyle.msoLineLongDashDot
                    Return 7
                Case MsoLineDashStyle.msoLineLongDashDotDot
                    Return 8
                Case MsoLineDashStyle.msoLineLongDash
                    Return 9
                Case MsoLineDashStyle.msoLineSquareDot
                    Return 10
            End Select
            ' msoLineSolid, msoLineDashStyleMixed and any number outside the cases above end here,
            ' so an unmatched style is drawn solid.
            Return 1
        End Get
    End Property

    ''' <summary>
    ''' Maps an Office arrowhead style to a Visio arrow number; for example msoArrowheadDiamond (5)
    ''' gives 22 and msoArrowheadOval (6) gives 20.
    ''' </summary>
    Private Shared Function toVisioArrow(ByVal style As MsoArrowheadStyle) As Integer
        Select Case style
            Case MsoArrowheadStyle.msoArrowheadTriangle
                Return 4
            Case MsoArrowheadStyle.msoArrowheadOpen
                Return 1
            Case MsoArrowheadStyle.msoArrowheadStealth
                Return 2
            Case MsoArrowheadStyle.msoArrowheadDiamond
                Return 22
            Case MsoArrowheadStyle.msoArrowheadOval
                Return 20
        End Select
        ' msoArrowheadNone, msoArrowheadStyleMixed and unknown numbers all end here, so that end
        ' gets no arrow.
        Return 0
    End Function
End Class
