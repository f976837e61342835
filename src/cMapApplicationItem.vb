''' <summary>
''' Holds a display text, a version string and a file kind; a list or combo box that shows the
''' item displays its Text, because ToString returns it.
''' </summary>
Public Class cMapApplicationItem
    Private mText As String
    Private mVersion As String
    Private mFileKind As ConvertRange.eFileKind

    Public Property Text() As String
        Get
            Return mText
        End Get
        Set(ByVal value As String)
            mText = value
        End Set
    End Property

    Public Property Version() As String
        Get
            Return mVersion
        End Get
        Set(ByVal value As String)
            mVersion = value
        End Set
    End Property

    Public Property FileKind() As ConvertRange.eFileKind
        Get
            Return mFileKind
        End Get
        Set(ByVal value As ConvertRange.eFileKind)
            mFileKind = value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing when Text was never set, since mText starts unassigned.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return mText
    End Function
End Class
