''' <summary>
''' Text of one shape with its margins, alignment, orientation and per-run font formatting; the
''' properties only store and return values.
''' </summary>
Public Class TextData
    ''' <summary>
    ''' Zero is oacHAlignNone, so a new TextData has no horizontal alignment until one is set;
    ''' oacHAlignOther is -1, outside the 0 to 9 run.
    ''' </summary>
    Public Enum oacHAlign As Integer
        oacHAlignNone = 0
        oacHAlignGeneral = 1
        oacHAlignCenter = 2
        oacHAlignLeft = 3
        oacHAlignRight = 4
        oacHAlignDistributed = 5
        oacHAlignJustify = 6
        oacHAlignCenterAcrossSelection = 7
        oacHAlignFill = 8
        oacHAlignMixed = 9
        oacHAlignOther = -1
    End Enum

    ''' <summary>
    ''' The default field value 0 is oacVAlignBottom, so an unset vertical alignment reads as
    ''' bottom rather than as unknown.
    ''' </summary>
    Public Enum oacVAlign As Integer
        oacVAlignBottom = 0
        oacVAlignTop = 1
        oacVAlignCenter = 2
        oacVAlignDistributed = 3
        oacVAlignJustify = 4
        oacVAlignBottomBaseLine = 5
        oacVAlignTopBaseline = 6
        oacVAlignMixed = 7
        oacVAlignOther = 8
    End Enum

    ''' <summary>
    ''' Values match Office's MsoTextOrientation constants; none is 0, so a new TextData's
    ''' Orientation holds a value with no named member until it is assigned.
    ''' </summary>
    Public Enum MsoTextOrientation As Integer
        msoTextOrientationDownward = 3
        msoTextOrientationHorizontal = 1
        msoTextOrientationHorizontalRotatedFarEast = 6
        msoTextOrientationMixed = -2
        msoTextOrientationUpward = 2
        msoTextOrientationVertical = 5
        msoTextOrientationVerticalFarEast = 4
    End Enum

    ''' <summary>
    ''' Starts as Nothing, not as an empty string.
    ''' </summary>
    Private mText As String
    ''' <summary>
    ''' Created with the object, so Characters is not Nothing unless a caller assigns Nothing
    ''' through the setter.
    ''' </summary>
    Private mCharacters As New CharactersDatas
    Private mAutoMargins As Boolean

#Region "  scale対象"
    Private mHorizontalAlignment As oacHAlign
    ''' <summary>
    ''' Margins are stored exactly as given, with no range check, so zero or negative values
    ''' pass through unchanged.
    ''' </summary>
    Private mMarginBottom As Single
    Private mMarginLeft As Single
    Private mMarginRight As Single
    Private mMarginTop As Single
    Private mOrientation As MsoTextOrientation
    Private mVerticalAlignment As oacVAlign
#End Region

    Private mDoCopyText As Boolean

    Public Property Text() As String
        Get
            Return mText
        End Get
        Set(ByVal value As String)
            mText = value
        End Set
    End Property

    ''' <summary>
    ''' The setter keeps the caller's collection object itself, so later changes made through
    ''' either reference show in both.
    ''' </summary>
    Public Property Characters() As CharactersDatas
        Get
            Return mCharacters
        End Get
        Set(ByVal value As CharactersDatas)
            mCharacters = value
        End Set
    End Property

    ''' <summary>
    ''' Stored independently of the four margins; setting it changes none of them.
    ''' </summary>
    Public Property AutoMargins() As Boolean
        Get
            Return mAutoMargins
        End Get
        Set(ByVal value As Boolean)
            mAutoMargins = value
        End Set
    End Property

#Region "  scale対象"

    Public Property HorizontalAlignment() As oacHAlign
        Get
            Return mHorizontalAlignment
        End Get
        Set(ByVal value As oacHAlign)
            mHorizontalAlignment = value
        End Set
    End Property

    Public Property MarginBottom() As Single
        Get
            Return mMarginBottom
        End Get
        Set(ByVal value As Single)
            mMarginBottom = value
        End Set
    End Property

    Public Property MarginLeft() As Single
        Get
            Return mMarginLeft
        End Get
        Set(ByVal value As Single)
            mMarginLeft = value
        End Set
    End Property

    Public Property MarginRight() As Single
        Get
            Return mMarginRight
        End Get
        Set(ByVal value As Single)
            mMarginRight = value
        End Set
    End Property

    Public Property MarginTop() As Single
        Get
            Return mMarginTop
        End Get
        Set(ByVal value As Single)
            mMarginTop = value
        End Set
    End Property

    Public Property Orientation() As MsoTextOrientation
        Get
            Return mOrientation
        End Get
        Set(ByVal value As MsoTextOrientation)
            mOrientation = value
        End Set
    End Property

    Public Property VerticalAlignment() As oacVAlign
        Get
            Return mVerticalAlignment
        End Get
        Set(ByVal value As oacVAlign)
            mVerticalAlignment = value
        End Set
    End Property
#End Region 'scale対象

    ''' <summary>
    ''' Only stored here; no other member of this class reads it.
    ''' </summary>
    Public Property DoCopyText() As Boolean
        Get
            Return mDoCopyText
        End Get
        Set(ByVal value As Boolean)
            mDoCopyText = value
        End Set
    End Property

End Class
