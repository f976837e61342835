''' <summary>
''' A source shape's fill as the Office program reports it.
''' </summary>
Public Class FillData
    Public Enum MsoFillType
        msoFillMixed = -2
        msoFillSolid = 1
        msoFillPatterned = 2
        msoFillGradient = 3
        msoFillTextured = 4
        msoFillBackground = 5
        msoFillPicture = 6
    End Enum

    ''' <summary>
    ''' Office colour: red in the low byte, blue in the high byte.
    ''' </summary>
    Public Property ForeColorRGB As Integer
    Public Property Transparency As Single
    Public Property Type As MsoFillType
    Public Property Visible As Boolean
End Class
