Imports System.IO

''' <summary>
''' The rules the conversion rests on: which shape map file is used, how the logs of one range are
''' gathered, and which Office version the registry reports.
''' </summary>
Public Class ConversionModelTests

    ''' <summary>
    ''' Each row gives the source version, the file kind, the Visio version and the one map file
    ''' expected on disk. For example, Word 12.0 gets ShapeMapW12.0.xml, while Word 14.0 and
    ''' PowerPoint 12.0 share ShapeMap12.0.xml. With Visio 15.0, Excel 14.0 gets ShapeMap15.0.xml.
    ''' </summary>
    <Theory>
    <InlineData("11.0", ConvertRange.eFileKind.excel, "14.0", "ShapeMap11.0.xml")>
    <InlineData("12.0", ConvertRange.eFileKind.word, "14.0", "ShapeMapW12.0.xml")>
    <InlineData("12.0", ConvertRange.eFileKind.powerpoint, "14.0", "ShapeMap12.0.xml")>
    <InlineData("14.0", ConvertRange.eFileKind.word, "14.0", "ShapeMap12.0.xml")>
    <InlineData("14.0", ConvertRange.eFileKind.excel, "15.0", "ShapeMap15.0.xml")>
    Public Sub ShapeMapLoadsTheSeedForTheVersions(version As String, kind As ConvertRange.eFileKind, visioVersion As String, expected As String)
        ' The folder does not exist yet, as on the first load.
        Dim folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()) & Path.DirectorySeparatorChar
        Try
            Dim map As New ShapeMap(version, kind, visioVersion)
            map.LoadFromXmlFile(folder)
            ' Exactly one file must be written into the new folder, under the expected name. A
            ' Count above 30 checks that entries were loaded from it.
            Assert.Equal({expected}, Directory.GetFiles(folder).Select(Function(f) Path.GetFileName(f)))
            Assert.True(map.Count > 30)
        Finally
            ' The load is expected to have created this folder.
            Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub GetConvertLogsGathersPageSetupAndNestedShapeLogs()
        Using host As New TestHost
            ' The range holds a page-setup log, a dropped shape with its own log, and a group
            ' whose member holds the third log.
            Dim range As New RangeData With {.Name = "Flow", .PageSetupData = New ExcelPageSetupData, .AutoShapeDatas = New AutoShapeDatas}
            range.PageSetupData.ConvertLogs.Add(New ConvertLog("paper", Nothing, ConvertLog.LogKings.Warning))
            Dim dropped As New AutoShapeData With {.Name = "Process 2", .DroppedShape = host.App.ActivePage.DrawRectangle(0, 0, 1, 1)}
            dropped.ConvertLogs.Add(New ConvertLog("font", Nothing, ConvertLog.LogKings.Infomation))
            Dim member As New AutoShapeData With {.Name = "Star 5"}
            member.ConvertLogs.Add(New ConvertLog("no map", Nothing, ConvertLog.LogKings.Warning))
            Dim group As New AutoShapeData With {.Name = "Group 7", .GroupItems = New AutoShapeDatas}
            group.GroupItems.Add(member)
            range.AutoShapeDatas.Add(dropped)
            range.AutoShapeDatas.Add(group)

            Dim logs = range.GetConvertLogs
            ' Page setup comes first, then the shapes in list order, with a group's members in
            ' place of the group. The page-setup log is owned by the range's own data, named
            ' "Flow".
            Assert.Equal({"paper", "font", "no map"}, logs.Cast(Of ConvertLog).Select(Function(l) l.Message))
            Assert.Equal({"Flow", "Process 2", "Star 5"}, logs.Cast(Of ConvertLog).Select(Function(l) l.AutoShapeData.Name))
            ' The expected count of 1 matches the one shape given a DroppedShape; the group and
            ' its member have none.
            Assert.Equal(1, logs.ConvertCount)
        End Using
    End Sub

    <Fact>
    Public Sub AFileWithNoEditorEndsTheConversionWithTheWrappedMessage()
        Using host As New TestHost
            Dim logs As ConvertLogs = Nothing
            ' The path has an unknown kind and a .txt name, and nothing is written to it.
            Dim range As New ConvertRange(Path.Combine(Path.GetTempPath(), "notes.txt"), "Flow", ConvertRange.eFileKind.unknown)
            ' Convert's message box is answered and its text captured, while logs stays Nothing.
            Dim seen = TestHost.AnswerModal(Sub() logs = New Controller(host.App).Convert(range, InfoForConvert.eConvertMode.ToShape))
            Assert.Null(logs)
            ' Only the fixed tail of the wrapped message is checked.
            Assert.Contains(" file could not be opened, or its page setup could not be read.", seen)
        End Using
    End Sub

    <Fact>
    Public Sub GetAppVersionReadsTheInstalledVersion()
        ' StandInInstallation.Install must run first so that GetAppVersion finds versions; this
        ' test uses no TestHost.
        HostStandIns.StandInInstallation.Install()
        Assert.Equal("14.0", _Globals.GetAppVersion(ConvertRange.eFileKind.excel))
        Assert.Equal("14.0", _Globals.GetAppVersion(ConvertRange.eFileKind.powerpoint))
        ' An unknown kind yields an empty string rather than an exception.
        Assert.Equal("", _Globals.GetAppVersion(ConvertRange.eFileKind.unknown))
    End Sub
End Class
