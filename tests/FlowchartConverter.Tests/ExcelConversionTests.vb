Imports System.IO
Imports Microsoft.Office.Core
Imports Visio = Microsoft.Office.Interop.Visio

''' <summary>
''' The Excel job end to end, as VisioHost joins it: the Convert button opens the range dialog on the .xlsx that
''' ExcelFixture writes, sheet "Flow" is converted in each mode, and the log window follows. Page positions are the
''' sheet's points / 72 plus the page's 0.25 in margins, with Y measured upward from the bottom of the page.
''' </summary>
Public Class ExcelConversionTests
    Implements IDisposable

    Private ReadOnly mFolder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly mFile As String = Path.Combine(mFolder, "flow.xlsx")

    Private Class ConvertButton : Implements IRibbonControl
        Public ReadOnly Property Id As String = "btnConvert" Implements IRibbonControl.Id
        Public ReadOnly Property Context As Object Implements IRibbonControl.Context
        Public ReadOnly Property Tag As String Implements IRibbonControl.Tag
    End Class

    Public Sub New()
        Directory.CreateDirectory(mFolder)
        ExcelFixture.Create(mFile)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(mFolder, True)
    End Sub

    ''' <summary>A test host whose add-in has built its ribbon, as Visio has it do on start.</summary>
    Private Shared Function NewHost() As TestHost
        Dim host As New TestHost
        host.Addin.GetCustomUI("Microsoft.Visio.Drawing")
        Return host
    End Function

    ''' <summary>Clicks the Convert button as the ribbon would and returns the range dialog it opened.</summary>
    Private Shared Function OpenDialog(host As TestHost) As SelectRangeForm
        host.Addin.ExecuteItemOnAction(New ConvertButton)
        Return TestHost.OpenForms(Of SelectRangeForm)().Single()
    End Function

    ''' <summary>Picks the fixture and the mode, clicks OK (answering the new-page question with No) and waits for the log window.</summary>
    Private Function Convert(host As TestHost, mode As InfoForConvert.eConvertMode) As ConvertLogForm
        Dim dialog = OpenDialog(host)
        dialog.txtPath.Text = mFile
        Assert.Equal({"Flow", "Notes"}, dialog.lstSheet.Items.Cast(Of String)())
        Assert.Equal("Flow", dialog.SheetName)
        dialog.ConvertMode = mode
        TestHost.AnswerModal(Sub() dialog.btnOK.PerformClick(), DialogResult.No)
        Assert.False(dialog.Visible)
        Assert.True(TestHost.PumpUntil(Function() TestHost.OpenForms(Of ConvertLogForm)().Any()))
        Assert.Equal("Flow", host.App.ActivePage.Name)
        Return TestHost.OpenForms(Of ConvertLogForm)().Single()
    End Function

    ''' <summary>The page box of a shape as "left,top WxH" in points of the sheet (page margins taken off).</summary>
    Private Shared Function SheetBox(s As Visio.Shape) As String
        Dim page = s.ContainingPage.PageSheet
        Dim x0, y0, x1, y1 As Double
        page.TransformXYFrom(s, 0, s.Cells("Height").ResultIU, x0, y0)
        page.TransformXYFrom(s, s.Cells("Width").ResultIU, 0, x1, y1)
        Dim top = page.Cells("PageHeight").ResultIU - 0.25 - y0
        Return String.Format("{0:0},{1:0} {2:0}x{3:0}", (x0 - 0.25) * 72, top * 72, (x1 - x0) * 72, (y0 - y1) * 72)
    End Function

    Private Shared Function Expected(ParamArray indexes As Integer()) As String()
        Return indexes.Select(Function(i) ExcelFixture.Boxes(i)).Select(Function(b) String.Format("{0:0},{1:0} {2:0}x{3:0}", b.Left, b.Top, b.Width, b.Height)).ToArray()
    End Function

    ''' <summary>"master|text" of each page shape but the notes, plus "|begin->end" for connectors.</summary>
    Private Shared Function Listing(page As Visio.Page) As String()
        Dim lines As New List(Of String)
        For Each s As Visio.Shape In page.Shapes
            If s.Text.Contains("flow.xlsx") Then Continue For
            Dim line = If(s.Master Is Nothing, "", s.Master.NameU) & "|" & s.Text.Replace(vbLf, vbCr)
            If s.OneD Then line &= String.Format("|{0}->{1}", s.Cells("BeginX").GlueTarget?.Name, s.Cells("EndX").GlueTarget?.Name)
            lines.Add(line)
        Next
        Return lines.ToArray()
    End Function

    ''' <summary>
    ''' Runs the action while a timer saves from the file dialog it opens into folder (under the name the dialog offers) and
    ''' answers OK to the message that follows. Mono's file dialog opens in the folder it used last, not the current one.
    ''' </summary>
    Private Shared Sub SaveThrough(action As Action, folder As String)
        ' Mono's file dialog reopens the folder it was last in, and hangs when that folder is gone.
        File.Delete(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), ".mono", "mwf_config"))
        Dim timer As New Timer With {.Interval = 50}
        Dim saved As Form = Nothing
        AddHandler timer.Tick, Sub()
                                   For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal AndAlso x.DialogResult = DialogResult.None).ToList()
                                       Dim save = Controls(f).OfType(Of Button).FirstOrDefault(Function(b) b.Text = "Save")
                                       If save Is Nothing OrElse saved Is f Then
                                           f.DialogResult = If(save Is Nothing, DialogResult.OK, DialogResult.Cancel)
                                       Else
                                           Dim name = Controls(f).OfType(Of ComboBox).First(Function(c) c.Text.EndsWith(".txt"))
                                           name.Text = Path.Combine(folder, name.Text)
                                           saved = f
                                           save.PerformClick()
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
    End Sub

    Private Shared Function Controls(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(k) {k}.Concat(Controls(k)))
    End Function

    <Fact>
    Public Sub ToShapeDropsMastersGluesConnectorsAndTakesTheSheetsNameAndSetup()
        Using host = NewHost()
            Dim log = Convert(host, InfoForConvert.eConvertMode.ToShape)
            Dim page = host.App.ActivePage
            Dim star = page.Shapes(4).Name
            Assert.Equal({"Terminator|Start", "Process|Read input" & vbCr & "data", "Decision|OK?", "|",
                          "Dynamic connector||Terminator->Process", "Dynamic connector||Process->Decision",
                          "Dynamic connector||Decision->" & star}, Listing(page))
            Assert.Equal(Expected(0, 1, 2), Enumerable.Range(1, 3).Select(Function(i) SheetBox(page.Shapes(i))))
            ' Line and fill come from the theme's accent1 through the shape style.
            Assert.Equal("RGB(79,129,189)", page.Shapes(1).Cells("FillForegnd").Formula)
            Assert.Equal(2, page.Shapes(1).Cells("LineWeight").Result(Visio.VisUnitCodes.visPoints), 3)
            ' Letter from the default printer's paper sizes, landscape, 80 %.
            Assert.Equal(1, page.PageSheet.Cells("PaperKind").ResultIU)
            Assert.Equal(11, page.PageSheet.Cells("PageWidth").ResultIU, 1)
            Assert.Equal(8.5, page.PageSheet.Cells("PageHeight").ResultIU, 1)
            Assert.Equal(2, page.PageSheet.Cells("PrintPageOrientation").ResultIU)
            Assert.Equal("80%", page.PageSheet.Cells("ScaleX").Formula)
            Dim notes = page.Shapes(page.Shapes.Count).Text
            Assert.Contains("flow.xlsx - Flow", notes)
            Assert.Contains(mFile & " - Flow", notes)
            Assert.Contains(Date.Now.ToString("yyyy"), notes)
            Assert.Equal("Converted shapes: 7", log.lblCount.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ToImagePastesEachShapeAtItsSheetPlaceOnANewPage()
        Using host = NewHost()
            Dim first = host.App.ActivePage
            first.DrawRectangle(1, 1, 2, 2)
            Convert(host, InfoForConvert.eConvertMode.ToImage)
            Dim page = host.App.ActivePage
            Assert.NotSame(first, page)
            Assert.Equal(1, first.Shapes.Count)
            ' Each picture holds the transparent frame and then the shape.
            Assert.Equal(Expected(0, 1, 2, 3), Enumerable.Range(1, 4).Select(Function(i) page.Shapes(i)).Select(Function(g) SheetBox(g.Shapes(g.Shapes.Count))))
            Dim n = Enumerable.Range(1, 4).Select(Function(i) page.Shapes(i).Name).ToArray()
            Assert.Equal({$"Dynamic connector||{n(0)}->{n(1)}", $"Dynamic connector||{n(1)}->{n(2)}", $"Dynamic connector||{n(2)}->{n(3)}"}, Listing(page).Skip(4))
        End Using
    End Sub

    <Fact>
    Public Sub AllCopyPastesOneBlockAtTheSheetsTopLeftAndTheDialogRemembersTheChoice()
        Using host = NewHost()
            Convert(host, InfoForConvert.eConvertMode.AllCopy).Close()
            Dim page = host.App.ActivePage
            Dim block = page.Shapes(1)
            Assert.Equal(2, page.Shapes.Count)
            Assert.Equal(7, block.Shapes.Count)
            Assert.Equal({"100,30 260x240"}, {SheetBox(block)})
            Assert.Equal(Expected(0, 1, 2, 3), Enumerable.Range(1, 4).Select(Function(i) SheetBox(block.Shapes(i))))
            Dim dialog = OpenDialog(host)
            Assert.Equal(mFile, dialog.FileName)
            Assert.Equal(InfoForConvert.eConvertMode.AllCopy, dialog.ConvertMode)
            Assert.Equal("Flow", dialog.SheetName)
        End Using
    End Sub

    <Fact>
    Public Sub AnUnreadableFileListsNoSheetAndOKWarns()
        Using host = NewHost()
            Dim dialog = OpenDialog(host)
            Dim bad = Path.Combine(mFolder, "old.xls")
            File.WriteAllText(bad, "not a workbook")
            dialog.txtPath.Text = bad
            Assert.Empty(dialog.lstSheet.Items)
            Assert.Equal("Convert: Choose a file and a range to convert.", TestHost.AnswerModal(Sub() dialog.btnOK.PerformClick()))
            Assert.True(dialog.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub CancelOnTheWaitFormStopsTheConversion()
        Using host = NewHost()
            Dim dialog = OpenDialog(host)
            dialog.txtPath.Text = mFile
            Dim timer As New Timer With {.Interval = 1}
            AddHandler timer.Tick, Sub() TestHost.OpenForms(Of WaitingForm)().ForEach(Sub(f) f.btnCancel.PerformClick())
            timer.Start()
            dialog.btnOK.PerformClick()
            timer.Dispose()
            Assert.Null(_Globals.ConvertLogs)
            Assert.False(TestHost.PumpUntil(Function() TestHost.OpenForms(Of ConvertLogForm)().Any()))
        End Using
    End Sub

    <Fact>
    Public Sub TheLogWindowCountsSelectsTheShapeAndSaves()
        Using host = NewHost()
            Dim log = Convert(host, InfoForConvert.eConvertMode.ToShape)
            Dim rows = log.lvLogs.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text & ": " & i.SubItems(2).Text).ToArray()
            Assert.Equal({"5-Point Star 4: The shape map has no entry for this shape, so it is converted as a picture."}, rows)
            Assert.Equal("Errors: 0   Warnings: 1", log.lblErrCount.Text)
            log.lvLogs.Items(0).Selected = True
            Assert.Same(host.App.ActivePage.Shapes(4), host.App.ActiveWindow.Selection.PrimaryItem)
            SaveThrough(Sub() log.btnSave.PerformClick(), mFolder)
            Dim saved = File.ReadAllLines(Path.Combine(mFolder, "log_flow_Flow.txt"), Text.Encoding.GetEncoding(932))
            Assert.Equal({"File: " & mFile, "Range: Flow", "", "Converted shapes: 7", "Errors: 0   Warnings: 1", "",
                          "Warning" & vbTab & "5-Point Star 4" & vbTab & "The shape map has no entry for this shape, so it is converted as a picture."}, saved)
        End Using
    End Sub

End Class
