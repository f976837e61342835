''' <summary>
''' Font settings for one run, stored with no checks between related flags, so Subscript and
''' Superscript, or Strikethrough and DoubleStrikethrough, can both be true at once.
''' </summary>
Public Class FontData
    ''' <summary>
    ''' Values match Excel's XlUnderlineStyle constants, hence the negative None and Double; the
    ''' Underline property is typed oacTextUnderline instead.
    ''' </summary>
    Public Enum XlUnderlineStyle As Integer
        xlUnderlineStyleNone = -4142
        xlUnderlineStyleSingle = 2
        xlUnderlineStyleDouble = -4119
        xlUnderlineStyleSingleAccounting = 4
        xlUnderlineStyleDoubleAccounting = 5
    End Enum

    ''' <summary>
    ''' Zero is oacNoUnderline, so a new FontData reads as not underlined; Mixed and Other close
    ''' the list at 18 and 19.
    ''' </summary>
    Public Enum oacTextUnderline As Integer
        oacNoUnderline = 0
        oacUnderlineDashHeavyLine = 1
        oacUnderlineDashLine = 2
        oacUnderlineDashLongHeavyLine = 3
        oacUnderlineDashLongLine = 4
        oacUnderlineDotDashHeavyLine = 5
        oacUnderlineDotDashLine = 6
        oacUnderlineDotDotDashHeavyLine = 7
        oacUnderlineDotDotDashLine = 8
        oacUnderlineDottedHeavyLine = 9
        oacUnderlineDottedLine = 10
        oacUnderlineDoubleLine = 11
        oacUnderlineHeavyLine = 12
        oacUnderlineSingleLine = 13
        oacUnderlineWavyDoubleLine = 14
        oacUnderlineWavyHeavyLine = 15
        oacUnderlineWavyLine = 16
        oacUnderlineWords = 17
        oacUnderlineMixed = 18
        oacUnderlineOther = 19
    End Enum

    Private mBold As Boolean
    ''' <summary>
    ''' No conversion happens on set or get, so the value comes back exactly as stored.
    ''' </summary>
    Private mColor As Long
    Private mItalic As Boolean
    ''' <summary>
    ''' Name and NameFarEast are separate fields that both start as Nothing; setting one leaves
    ''' the other unchanged.
    ''' </summary>
    Private mName As String
    ''' <summary>
    ''' Size is a Double and Spacing a Single, both stored without range checks, so zero or
    ''' negative values pass through.
    ''' </summary>
    Private mSize As Double
    Private mStrikethrough As Boolean
    Private mSubscript As Boolean
    Private mSuperscript As Boolean
    Private mUnderline As oacTextUnderline
    Private mNameFarEast As String
    ''' <summary>
    ''' Backs DoubleStrikethrough; the differing capital letter does not matter because Visual
    ''' Basic names ignore case.
    ''' </summary>
    Private mDoubleStrikeThrough As Boolean
    Private mSpacing As Single

    Public Property Bold() As Boolean
        Get
            Return mBold
        End Get
        Set(ByVal value As Boolean)
            mBold = value
        End Set
    End Property

    Public Property Color() As Long
        Get
            Return mColor
        End Get
        Set(ByVal value As Long)
            mColor = value
        End Set
    End Property

    Public Property Italic() As Boolean
        Get
            Return mItalic
        End Get
        Set(ByVal value As Boolean)
            mItalic = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal value As String)
            mName = value
        End Set
    End Property

    Public Property Size() As Double
        Get
            Return mSize
        End Get
        Set(ByVal value As Double)
            mSize = value
        End Set
    End Property

    Public Property Strikethrough() As Boolean
        Get
            Return mStrikethrough
        End Get
        Set(ByVal value As Boolean)
            mStrikethrough = value
        End Set
    End Property

    Public Property Subscript() As Boolean
        Get
            Return mSubscript
        End Get
        Set(ByVal value As Boolean)
            mSubscript = value
        End Set
    End Property

    Public Property Superscript() As Boolean
        Get
            Return mSuperscript
        End Get
        Set(ByVal value As Boolean)
            mSuperscript = value
        End Set
    End Property

    ''' <summary>
    ''' Accepts any Integer cast to oacTextUnderline, not only the named members.
    ''' </summary>
    Public Property Underline() As oacTextUnderline
        Get
            Return mUnderline
        End Get
        Set(ByVal value As oacTextUnderline)
            mUnderline = value
        End Set
    End Property

    Public Property NameFarEast() As String
        Get
            Return mNameFarEast
        End Get
        Set(ByVal value As String)
            mNameFarEast = value
        End Set
    End Property

    Public Property DoubleStrikethrough() As Boolean
        Get
            Return mDoubleStrikeThrough
        End Get
        Set(ByVal value As Boolean)
            mDoubleStrikeThrough = value
        End Set
    End Property

    Public Property Spacing() As Single
        Get
            Return mSpacing
        End Get
        Set(ByVal value As Single)
            mSpacing = value
        End Set
    End Property
End Class
