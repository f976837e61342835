''' <summary>
''' One run of formatted text whose positions from BeginPos to EndPos share the font in
''' FontData; nothing checks that BeginPos is not after EndPos, and FontData is Nothing until
''' assigned.
''' </summary>
Public Class CharactersData
    Private mBeginPos As Integer
    Private mEndPos As Integer
    Private mFontData As FontData

    Public Property BeginPos() As Integer
        Get
            Return mBeginPos
        End Get
        Set(ByVal value As Integer)
            mBeginPos = value
        End Set
    End Property

    Public Property EndPos() As Integer
        Get
            Return mEndPos
        End Get
        Set(ByVal value As Integer)
            mEndPos = value
        End Set
    End Property

    ''' <summary>
    ''' Keeps the caller's FontData object, so later changes to it show through this run.
    ''' </summary>
    Public Property FontData() As FontData
        Get
            Return mFontData
        End Get
        Set(ByVal value As FontData)
            mFontData = value
        End Set
    End Property
End Class
