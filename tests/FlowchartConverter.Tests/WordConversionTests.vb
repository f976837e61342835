Imports Microsoft.Office.Core
Imports Visio = Microsoft.Office.Interop.Visio

''' <summary>
''' The Word job end to end: the Convert button's dialog lists the pages of the fixture, and page 2 is
''' converted in each mode. Word positions are page points from the page's top left (the Word editor
''' drops Visio's page margins), so a box's centre is at ((left + width / 2) / 72, height - (top + height / 2) / 72).
''' </summary>
Public Class WordConversionTests

    Private Class RibbonControl : Implements IRibbonControl
        Public ReadOnly Property Id As String = "btnConvert" Implements IRibbonControl.Id
        Public ReadOnly Property Context As Object Implements IRibbonControl.Context
        Public ReadOnly Property Tag As String Implements IRibbonControl.Tag
    End Class

    Private Shared Function FixturePath() As String
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), "word-e2e.docx")
        WordFixture.Create(path)
        Return path
    End Function

    ''' <summary>Opens the dialog through the Convert button, checks its pages, picks page 2 and the mode, and clicks OK.</summary>
    Private Shared Function Convert(host As TestHost, mode As InfoForConvert.eConvertMode) As Visio.Page
        host.Addin.GetCustomUI("Microsoft.Visio.Drawing")
        host.Addin.ExecuteItemOnAction(New RibbonControl)
        ' Under Mono a dialog that closes itself while disabled stays among the open forms: take the new one.
        Dim dialog = TestHost.OpenForms(Of SelectRangeForm)().Last()
        dialog.txtPath.Text = FixturePath()
        Assert.Equal({"Page 1", "Page 2"}, dialog.lstSheet.Items.Cast(Of String)())
        dialog.lstSheet.SelectedIndex = 1
        dialog.ConvertMode = mode
        dialog.btnOK.PerformClick()
        Return host.App.ActivePage
    End Function

    ''' <summary>Asserts that shape covers the document box (left, top, width, height in points).</summary>
    Private Shared Sub AssertAt(shape As Visio.Shape, left As Double, top As Double, width As Double, height As Double)
        Dim pageHeight = shape.ContainingPage.PageSheet.Cells("PageHeight").ResultIU
        Assert.Equal((left + width / 2) / 72, shape.Cells("PinX").ResultIU, 3)
        Assert.Equal(pageHeight - (top + height / 2) / 72, shape.Cells("PinY").ResultIU, 3)
        Assert.Equal(width / 72, shape.Cells("Width").ResultIU, 3)
        Assert.Equal(height / 72, shape.Cells("Height").ResultIU, 3)
    End Sub

    ''' <summary>Asserts that the first three shapes and the sixth (the group) sit at their boxes and the fourth and fifth glue the three in turn.</summary>
    Private Shared Sub AssertFlowchart(s As List(Of Visio.Shape))
        For Each i In {0, 1, 2, 5}
            Dim b = WordFixture.Boxes(i + 1)
            AssertAt(s(i), b.Left, b.Top, b.Width, b.Height)
        Next
        For i = 3 To 4
            Assert.Same(s(i - 3), s(i).Cells("BeginX").GlueTarget)
            Assert.Same(s(i - 2), s(i).Cells("EndX").GlueTarget)
        Next
    End Sub

    <Fact>
    Public Sub ToShapeRebuildsPageTwoFromMastersWithGlueAndTheDocumentsPageSetup()
        Using host As New TestHost
            Dim page = Convert(host, InfoForConvert.eConvertMode.ToShape)
            Dim s = page.Shapes.Cast(Of Visio.Shape).ToList()
            Assert.Equal("Page 2", page.Name)
            Assert.Equal({"Terminator", "Process", "Decision", "Dynamic connector", "Dynamic connector"}, s.Take(5).Select(Function(x) x.Master.NameU))
            Assert.Equal({"Start", "Do work", "OK?"}, s.Take(3).Select(Function(x) x.Text))
            AssertFlowchart(s)
            ' The group's members are dropped into it at their places in the group (local inches, y up).
            Dim members = s(5).Shapes.Cast(Of Visio.Shape).ToList()
            Assert.Equal({"Rectangle", "Ellipse"}, members.Select(Function(x) x.Master.NameU))
            Assert.Equal("Note", members(0).Text)
            Assert.Equal({0.833, 0.833}, members.Select(Function(x) Math.Round(x.Cells("PinX").ResultIU, 3)))
            Assert.Equal({0.625, 0.208}, members.Select(Function(x) Math.Round(x.Cells("PinY").ResultIU, 3)))
            ' A4 portrait from w:pgSz: 210 x 297 mm.
            Dim sheet = page.PageSheet
            Assert.Equal(210 / 25.4, sheet.Cells("PageWidth").ResultIU, 3)
            Assert.Equal(297 / 25.4, sheet.Cells("PageHeight").ResultIU, 3)
            Assert.Equal(9, sheet.Cells("PaperKind").ResultIU)
            ' The log window opens through the queued marker event with the counts.
            Assert.True(TestHost.PumpUntil(Function() TestHost.OpenForms(Of ConvertLogForm)().Any()))
            Dim log = TestHost.OpenForms(Of ConvertLogForm)().Single()
            Assert.Equal("Converted shapes: 6", log.lblCount.Text)
            Assert.Equal("Errors: 0   Warnings: 0", log.lblErrCount.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ToImagePastesEachBoxAtItsDocumentPositionAndGluesTheConnectors()
        Using host As New TestHost
            Dim s = Convert(host, InfoForConvert.eConvertMode.ToImage).Shapes.Cast(Of Visio.Shape).ToList()
            ' The three boxes are pasted, the group through PasteSpecial; the connectors are still drawn and glued.
            Assert.All({s(0), s(1), s(2), s(5)}, Sub(x) Assert.Null(x.Master))
            AssertFlowchart(s)
            Assert.Equal(6, _Globals.ConvertLogs.ConvertCount)
        End Using
    End Sub

    <Fact>
    Public Sub AllCopyPastesPageTwoAsOneBlockAtItsDocumentPosition()
        Using host As New TestHost
            Dim page = Convert(host, InfoForConvert.eConvertMode.AllCopy)
            ' One pasted block, then the conversion notes: the block holds the six shapes of page 2 only.
            Assert.Equal(2, page.Shapes.Count)
            Assert.Equal(6, page.Shapes(1).Shapes.Count)
            AssertAt(page.Shapes(1), 200, 100, 300, 262)
        End Using
    End Sub

    <Fact>
    Public Sub APageTheDocumentLacksEndsTheConversionWithAMessage()
        Using host As New TestHost
            Dim logs As ConvertLogs = Nothing
            Dim range As New ConvertRange(FixturePath(), "Page 3", ConvertRange.eFileKind.unknown)
            Dim seen = TestHost.AnswerModal(Sub() logs = New Controller(host.App).Convert(range, InfoForConvert.eConvertMode.ToShape))
            Assert.Null(logs)
            Assert.Contains("The page ""Page 3"" was not found.", seen)
            Assert.Equal(0, host.App.ActivePage.Shapes.Count)
        End Using
    End Sub

End Class
