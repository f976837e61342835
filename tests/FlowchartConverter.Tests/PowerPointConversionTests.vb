Imports System.IO
Imports Visio = Microsoft.Office.Interop.Visio

''' <summary>
''' The PowerPoint job end to end: Connect's Convert button opens the range dialog on the .pptx that
''' PowerPointFixture writes, slide 2 is converted in each mode, and the log window follows. Page
''' positions are the slide's in inches plus the page's 0.25 in margins, with Y measured upward.
''' </summary>
Public Class PowerPointConversionTests
    Implements IDisposable

    Private ReadOnly mFolder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly mFile As String

    Public Sub New()
        Directory.CreateDirectory(mFolder)
        mFile = PowerPointFixture.Create(mFolder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(mFolder, True)
    End Sub

    ''' <summary>Opens the dialog, checks the slide list, converts slide 2 in the chosen mode and returns the log window.</summary>
    Private Function ConvertSlide2(host As TestHost, mode As Func(Of SelectRangeForm, RadioButton)) As ConvertLogForm
        host.Addin.RibbonAction_Convert(Nothing)
        Dim dialog = TestHost.OpenForms(Of SelectRangeForm)().Single()
        dialog.txtPath.Text = mFile
        Assert.Equal({"Slide 1", "Slide 2"}, dialog.lstSheet.Items.Cast(Of String)())
        dialog.lstSheet.SelectedIndex = 1
        mode(dialog).Checked = True
        dialog.btnOK.PerformClick()
        Assert.True(TestHost.PumpUntil(Function() TestHost.OpenForms(Of ConvertLogForm)().Any()))
        Assert.False(dialog.Visible)
        Assert.Equal("Slide 2", host.App.ActivePage.Name)
        Return TestHost.OpenForms(Of ConvertLogForm)().Single()
    End Function

    ''' <summary>"master|text|PinX,PinY WxH" of each page shape but the notes, plus "|begin->end" for connectors.</summary>
    Private Shared Function Listing(page As Visio.Page) As String()
        Dim lines As New List(Of String)
        For Each s As Visio.Shape In page.Shapes
            If s.Text.Contains("flow.pptx") Then Continue For
            Dim line = String.Format("{0}|{1}|{2:0.00},{3:0.00} {4:0.00}x{5:0.00}", If(s.Master Is Nothing, "", s.Master.NameU), s.Text,
                s.Cells("PinX").ResultIU, s.Cells("PinY").ResultIU, s.Cells("Width").ResultIU, s.Cells("Height").ResultIU)
            If s.OneD <> 0 Then line &= String.Format("|{0}->{1}", s.Cells("BeginX").GlueTarget?.Name, s.Cells("EndX").GlueTarget?.Name)
            lines.Add(line)
        Next
        Return lines.ToArray()
    End Function

    <Fact>
    Public Sub ToShapeDropsMastersGluesConnectorsAndSizesThePageFromTheSlide()
        Using host As New TestHost
            Dim log = ConvertSlide2(host, Function(f) f.rabModeShape)
            ' The title placeholder has no map entry, so it comes as a picture where the master places it.
            Assert.Equal({"||5.67,6.34 9.75x1.25",
                          "Terminator|Start|2.68,5.12 2.08x0.69",
                          "Process|Check order|2.68,3.87 2.08x0.69",
                          "Decision|In stock?|2.68,2.41 2.08x1.11",
                          "Dynamic connector||2.68,4.49 0.56x0.00|Terminator->Process",
                          "Dynamic connector||2.68,3.24 0.56x0.00|Process->Decision"}, Listing(host.App.ActivePage))
            ' A4 landscape, 780 x 540 pt: 275 x 191 mm (540 x 0.352778 = 190.50012).
            Dim sheet = host.App.ActivePage.PageSheet
            Assert.Equal(275, sheet.Cells("PageWidth").ResultIU * 25.4, 0)
            Assert.Equal(191, sheet.Cells("PageHeight").ResultIU * 25.4, 0)
            Assert.Equal(9, sheet.Cells("PaperKind").ResultIU)
            Assert.Equal(2, sheet.Cells("PrintPageOrientation").ResultIU)
            Assert.Equal("Converted shapes: 6", log.lblCount.Text)
            Assert.StartsWith("Errors: 0", log.lblErrCount.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ToImagePastesEachShapeAtItsSlidePosition()
        Using host As New TestHost
            Dim log = ConvertSlide2(host, Function(f) f.rabModeImage)
            Dim shapes = Listing(host.App.ActivePage)
            ' Auto shapes come with their padding rectangle, 10 pt on each side.
            Assert.Equal({"||5.67,6.34 9.75x1.25", "||2.68,5.12 2.38x0.99", "||2.68,3.87 2.38x0.99", "||2.68,2.41 2.38x1.40"}, shapes.Take(4))
            Assert.All(shapes.Skip(4), Sub(c) Assert.Matches("^Dynamic connector\|.*\|Group\.\d+->Group\.\d+$", c))
            Assert.Equal("Converted shapes: 6", log.lblCount.Text)
        End Using
    End Sub

    <Fact>
    Public Sub AllCopyPastesTheSlideAsOneBlock()
        Using host As New TestHost
            Dim log = ConvertSlide2(host, Function(f) f.rabModeAllCopy)
            ' From the title's top left (39, 21.6 pt) to the decision's bottom (390 pt).
            Assert.Equal({"||5.67,4.41 9.75x5.12"}, Listing(host.App.ActivePage))
            ' The connectors were copied in the block, so there is nothing to glue.
            Assert.Equal({"Arrow 1", "Arrow 2"}, log.lvLogs.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text))
        End Using
    End Sub

    <Fact>
    Public Sub AMissingSlideIsReported()
        Using host As New TestHost
            Dim controller As New Controller(host.App)
            Dim message = TestHost.AnswerModal(Sub() controller.Convert(New ConvertRange(mFile, "Slide 3", ConvertRange.eFileKind.unknown), InfoForConvert.eConvertMode.ToShape))
            Assert.Contains("The slide ""Slide 3"" was not found.", message)
        End Using
    End Sub
End Class
