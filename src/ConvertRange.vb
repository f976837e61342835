''' <summary>
''' The file and range the user chose, with the kind of file taken from its extension. It also
''' makes the file editor for that kind.
''' </summary>
Public Class ConvertRange
    Public Enum eFileKind
        unknown = 0
        excel
        word
        powerpoint
        ExcelFile = excel
    End Enum

    Private mFullFileName As String
    Private mRangeName As String
    Private mFileKind As eFileKind

    ''' <summary>
    ''' fileKind is used only when it is known; otherwise the kind comes from the extension.
    ''' </summary>
    Public Sub New(ByVal fullFileName As String, ByVal rangeName As String, ByVal fileKind As eFileKind)
        mFullFileName = fullFileName
        mRangeName = rangeName
        mFileKind = fileKind
        If fileKind = eFileKind.unknown Then mFileKind = GetFileKindFromFileName(fullFileName)
    End Sub

    Public ReadOnly Property FullFileName As String
        Get
            Return mFullFileName
        End Get
    End Property

    Public ReadOnly Property RangeName As String
        Get
            Return mRangeName
        End Get
    End Property

    Public ReadOnly Property FileKind As eFileKind
        Get
            Return mFileKind
        End Get
    End Property

    ''' <summary>
    ''' The program's name, put before messages about the file; "" for an unknown kind.
    ''' </summary>
    Public ReadOnly Property FileKindName As String
        Get
            Select Case mFileKind
                Case eFileKind.excel
                    Return "Excel"
                Case eFileKind.word
                    Return "Word"
                Case eFileKind.powerpoint
                    Return "PowerPoint"
            End Select
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Starts the program for this file's kind; throws NotSupportedException for an unknown kind.
    ''' </summary>
    Public Function CreateFileEditor() As IFileEditor
        Dim editor As IFileEditor = CreateFileEditor(mFileKind)
        If editor Is Nothing Then Throw New NotSupportedException(mFullFileName)
        Return editor
    End Function

    ''' <summary>
    ''' Starts the program for the kind and returns its editor, or Nothing when no editor exists for
    ''' the kind. The editors' constructors throw when the program does not start.
    ''' </summary>
    Public Shared Function CreateFileEditor(ByVal kind As eFileKind) As IFileEditor
        Select Case kind
            Case eFileKind.excel
                Return New ExcelFileEditor
            Case eFileKind.word
                Return New WordFileEditor
            Case eFileKind.powerpoint
                Return New PowerPointFileEditor
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' .xls/.xlsx give excel, .doc/.docx word, .ppt/.pptx powerpoint, anything else unknown.
    ''' </summary>
    Public Shared Function GetFileKindFromFileName(ByVal fileName As String) As eFileKind
        Select Case IO.Path.GetExtension(fileName).ToLowerInvariant()
            Case ".xls", ".xlsx"
                Return eFileKind.excel
            Case ".doc", ".docx"
                Return eFileKind.word
            Case ".ppt", ".pptx"
                Return eFileKind.powerpoint
        End Select
        Return eFileKind.unknown
    End Function
End Class
