Imports System.Drawing.Printing

''' <summary>
''' State shared by the whole add-in, and the installed Office versions.
''' </summary>
Friend Module _Globals
    ''' <summary>
    ''' True while Controller.Convert runs.
    ''' </summary>
    Public InConvertProc As Boolean
    ''' <summary>
    ''' Logs of the last conversion, shown by Controller.ShowConvertLog; Nothing after a failed or
    ''' cancelled one.
    ''' </summary>
    Public ConvertLogs As ConvertLogs

    Private mAppVersions As New Dictionary(Of ConvertRange.eFileKind, String)
    Private mPaperSizes As PrinterSettings.PaperSizeCollection

    ''' <summary>
    ''' The highest installed version ("15.0", "14.0", "12.0" or "11.0") of the program for the
    ''' kind, or "" when none is installed or the kind is unknown. Found once per kind.
    ''' </summary>
    Public Function GetAppVersion(ByVal fileKind As ConvertRange.eFileKind) As String
        Dim version As String = Nothing
        If mAppVersions.TryGetValue(fileKind, version) Then Return version
        Dim probes As Func(Of Boolean)() = {}
        Select Case fileKind
            Case ConvertRange.eFileKind.excel
                probes = {AddressOf Solrivel.Shared.InstallChecker.Excel15_IsInstalled, AddressOf Solrivel.Shared.InstallChecker.Excel14_IsInstalled,
                          AddressOf Solrivel.Shared.InstallChecker.Excel12_IsInstalled, AddressOf Solrivel.Shared.InstallChecker.Excel11_IsInstalled}
            Case ConvertRange.eFileKind.word
                probes = {AddressOf Solrivel.Shared.InstallChecker.Word15_IsInstalled, AddressOf Solrivel.Shared.InstallChecker.Word14_IsInstalled,
                          AddressOf Solrivel.Shared.InstallChecker.Word12_IsInstalled, AddressOf Solrivel.Shared.InstallChecker.Word11_IsInstalled}
            Case ConvertRange.eFileKind.powerpoint
                probes = {AddressOf Solrivel.Shared.InstallChecker.PowerPoint15_IsInstalled, AddressOf Solrivel.Shared.InstallChecker.PowerPoint14_IsInstalled,
                          AddressOf Solrivel.Shared.InstallChecker.PowerPoint12_IsInstalled, AddressOf Solrivel.Shared.InstallChecker.PowerPoint11_IsInstalled}
        End Select
        Dim versions() As String = {"15.0", "14.0", "12.0", "11.0"}
        version = ""
        For i As Integer = 0 To probes.Length - 1
            If probes(i)() Then
                version = versions(i)
                Exit For
            End If
        Next
        mAppVersions(fileKind) = version
        Return version
    End Function

    ''' <summary>
    ''' The paper sizes of the default printer, read once.
    ''' </summary>
    Public ReadOnly Property PaperSizes As PrinterSettings.PaperSizeCollection
        Get
            If mPaperSizes Is Nothing Then mPaperSizes = New PrinterSettings().PaperSizes
            Return mPaperSizes
        End Get
    End Property
End Module
