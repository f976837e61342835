Imports System.IO
Imports System.Runtime.ExceptionServices
Imports Microsoft.Office.Core

''' <summary>
''' The shape map editor as Visio starts it, through the EditShapeMap marker. The tests change the files in the
''' local application data folder and put back what was there.
''' </summary>
Public Class ShapeMapEditorTests
    Implements IDisposable

    ''' <summary>
    ''' QueueMarkerEvent hands this string to the running add-in, which reacts by opening the
    ''' editor.
    ''' </summary>
    Private Const Marker As String = "/sid=Solrivel.FlowchartConverter /cmd=EditShapeMap"
    ''' <summary>
    ''' Paths are built by plain concatenation with file names, so this folder string has to end
    ''' with a separator.
    ''' </summary>
    Private ReadOnly mFolder As String = _Shared.GetLocalAppDataFolder()
    ''' <summary>
    ''' A value of Nothing records that the file did not exist, so Dispose deletes it rather than
    ''' restoring it.
    ''' </summary>
    Private ReadOnly mSaved As New Dictionary(Of String, Byte())
    Private ReadOnly mTemp As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())

    ''' <summary>Puts the files aside, so that the editor starts from the seed and scans the stencils.</summary>
    Public Sub New()
        Directory.CreateDirectory(mTemp)
        For Each name In {"ShapeMap12.0.xml", "ShapeMapW12.0.xml", "StencilInfo.xml", "Solrivel.FlowchartConverter.prefs"}
            Dim file = mFolder & name
            ' Contents are read before the delete, so Dispose can write them back byte for byte.
            mSaved(file) = If(IO.File.Exists(file), IO.File.ReadAllBytes(file), Nothing)
            IO.File.Delete(file)
        Next
    End Sub

    ''' <summary>
    ''' Files a test created where none existed are removed, and the others get their saved bytes
    ''' back.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each saved In mSaved
            If saved.Value Is Nothing Then File.Delete(saved.Key) Else File.WriteAllBytes(saved.Key, saved.Value)
        Next
        Directory.Delete(mTemp, True)
    End Sub

    ''' <summary>
    ''' Only Id is set, so the add-in sees a click on "btnConvert" with no context or tag.
    ''' </summary>
    Private Class RibbonControl : Implements IRibbonControl
        Public ReadOnly Property Id As String = "btnConvert" Implements IRibbonControl.Id
        Public ReadOnly Property Context As Object Implements IRibbonControl.Context
        Public ReadOnly Property Tag As String Implements IRibbonControl.Tag
    End Class

    ''' <summary>
    ''' Queues the marker and, once the modal editor shows, runs drive inside its loop (onTick runs on every tick
    ''' before). The editor is cancelled if drive leaves it open, modal boxes still open after 10 s are closed, and
    ''' a failure in drive is rethrown.
    ''' </summary>
    Private Shared Sub RunEditor(host As TestHost, drive As Action(Of EditShapeMapForm), Optional onTick As Action = Nothing)
        ' failure and done are captured by the Tick lambda and shared across ticks; done is what
        ' ends the pumping loop below.
        Dim failure As Exception = Nothing, done = False
        Dim deadline = Date.Now.AddSeconds(10)
        ' A 1 ms interval lets onTick catch short-lived boxes before they finish; otherwise 20 ms
        ' is enough to notice the editor.
        Dim timer As New Timer With {.Interval = If(onTick Is Nothing, 20, 1)}
        AddHandler timer.Tick, Sub()
                                   onTick?.Invoke()
                                   Dim editor = TestHost.OpenForms(Of EditShapeMapForm)().FirstOrDefault(Function(f) f.Visible)
                                   ' The deadline is checked before the editor, so a stuck run
                                   ' always ends. A timeout is recorded only if drive has not
                                   ' already failed. Every modal form is cancelled so its
                                   ' ShowDialog returns and the pumping can stop.
                                   If Date.Now > deadline Then
                                       If failure Is Nothing Then failure = New TimeoutException("The editor did not open, or a box stayed open.")
                                       Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToList().ForEach(Sub(f) f.DialogResult = DialogResult.Cancel)
                                       done = True
                                   ElseIf editor IsNot Nothing Then
                                       ' The timer stops before drive runs, because drive runs
                                       ' inside this tick and any modal box it opens pumps
                                       ' messages. Ticks would otherwise re-enter and drive the
                                       ' editor again.
                                       timer.Stop()
                                       Try
                                           drive(editor)
                                       Catch ex As Exception
                                           failure = ex
                                       End Try
                                       ' If drive left the editor open, cancelling it ends its
                                       ' modal loop, so the marker handling can return.
                                       If editor.Visible Then editor.DialogResult = DialogResult.Cancel
                                       done = True
                                   End If
                               End Sub
        timer.Start()
        ' The timer is started first, so it is already polling when the marker opens the editor.
        host.App.QueueMarkerEvent(Marker)
        ' PumpUntil gives up after two seconds, so it is called again until done; the ten-second
        ' deadline in the tick bounds the loop.
        Do Until TestHost.PumpUntil(Function() done)
        Loop
        timer.Dispose()
        ' Rethrowing through ExceptionDispatchInfo keeps the original stack trace of the failure
        ' raised inside drive.
        If failure IsNot Nothing Then ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    Private Shared Function Texts(list As ListView) As String()
        Return list.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray()
    End Function

    ''' <summary>
    ''' First throws when no row has that text, which fails the test at that point.
    ''' </summary>
    Private Shared Sub SelectRow(list As ListView, text As String)
        list.Items.Cast(Of ListViewItem).First(Function(i) i.Text = text).Selected = True
    End Sub

    ''' <summary>"stencil file|master" of the saved ShapeMap12.0.xml's row for type 1 / autoShapeType.</summary>
    Private Function SavedRow(autoShapeType As Integer) As String
        ' Only the first row with Type 1 and the given AutoShapeType is read, and there must be
        ' one. For example, SavedRow(61) after mapping Can gives "BASIC_M.vss|Can".
        Dim row = XDocument.Load(mFolder & "ShapeMap12.0.xml").Root.<ShapeMapItem>.First(Function(r) r.@AutoShapeType = CStr(autoShapeType) AndAlso r.@Type = "1")
        Return row.<StencilFileName>.Value & "|" & row.<ShapeNameU>.Value
    End Function

    ''' <summary>The rows of a map file, each as one line of XML.</summary>
    Private Shared Function Rows(file As String) As String()
        ' Each element is compared as unformatted XML, so whitespace and the declaration are
        ' ignored, unlike a comparison of the raw text.
        Return XDocument.Load(file).Root.Elements().Select(Function(e) e.ToString(SaveOptions.DisableFormatting)).ToArray()
    End Function

    <Fact>
    Public Sub TheCommandMapsTheProcessShapeForTheNextConversion()
        ' The seed file in the system folder gives the expected row names, because the constructor
        ' removed the local map.
        Dim seedRows = XDocument.Load(_Shared.GetSystemFolderPath() & "ShapeMap12.0.xml").Root.<ShapeMapItem>.Select(Function(r) r.@Name).ToArray()
        Using host As New TestHost
            RunEditor(host, Sub(editor)
                                Assert.Equal({"Excel, PowerPoint 2007 2010", "Word 2007 2010"}, editor.cmbApp.Items.Cast(Of Object).Select(Function(i) i.ToString()))
                                Assert.Equal(seedRows, Texts(editor.lvShapeMap))
                                ' The stencil names are sorted before comparing, so the order of
                                ' the scan does not matter.
                                Assert.Equal({"Basic Flowchart Shapes", "Basic Shapes", "Connectors"}, Texts(editor.lvStencil).OrderBy(Function(t) t))
                                SelectRow(editor.lvShapeMap, "Flowchart: Process")
                                SelectRow(editor.lvStencil, "Basic Shapes")
                                Assert.Contains("Can", Texts(editor.lvShape))
                                SelectRow(editor.lvShape, "Can")
                                ' Set assigns the selected stencil and master to the selected map
                                ' row, which stays selected; its three columns are checked next.
                                editor.btnSet.PerformClick()
                                Assert.Equal({"Flowchart: Process", "Basic Shapes", "Can"}, {0, 1, 2}.Select(Function(c) editor.lvShapeMap.SelectedItems(0).SubItems(c).Text))
                                editor.btnOK.PerformClick()
                            End Sub)
            ' Only OK writes the map. The finished stencil scan also leaves StencilInfo.xml
            ' behind.
            Assert.Equal("BASIC_M.vss|Can", SavedRow(61))
            Assert.True(File.Exists(mFolder & "StencilInfo.xml"))

            ' The next ToShape conversion drops the mapped master for the process shape.
            Dim workbook = Path.Combine(mTemp, "flow.xlsx")
            ExcelFixture.Create(workbook)
            ' GetCustomUI is called before the ribbon action is run, and the range dialog is
            ' expected to open on the next line.
            host.Addin.GetCustomUI("Microsoft.Visio.Drawing")
            host.Addin.ExecuteItemOnAction(New RibbonControl)
            Dim dialog = TestHost.OpenForms(Of SelectRangeForm)().Single()
            dialog.txtPath.Text = workbook
            dialog.ConvertMode = InfoForConvert.eConvertMode.ToShape
            ' The box that opens after OK is answered No before the shapes are checked.
            TestHost.AnswerModal(Sub() dialog.btnOK.PerformClick(), DialogResult.No)
            ' The process shape is found by its text, which begins with its first run "Read ".
            Dim process = host.App.ActivePage.Shapes.Cast(Of Microsoft.Office.Interop.Visio.Shape).First(Function(s) s.Text.StartsWith("Read"))
            Assert.Equal("Can", process.Master.NameU)
        End Using
    End Sub

    <Fact>
    Public Sub CancelKeepsTheFileResetBringsBackTheSeedAndSwitchingAsks()
        Using host As New TestHost
            ' Cancelling the stencil scan saves no stencil list.
            RunEditor(host, Sub(editor)
                                Assert.Empty(editor.lvStencil.Items)
                                SelectRow(editor.lvShapeMap, "Flowchart: Process")
                                editor.btnClear.PerformClick()
                                editor.btnCancel.PerformClick()
                            End Sub, Sub() TestHost.OpenForms(Of WaitingForm)().ForEach(Sub(f) f.btnCancel.PerformClick()))
            Assert.False(File.Exists(mFolder & "StencilInfo.xml"))
            Dim seed = _Shared.GetSystemFolderPath() & "ShapeMap12.0.xml"
            ' The text is compared byte for byte, so the local map is the seed as written, with
            ' the cleared row not saved.
            Assert.Equal(File.ReadAllText(seed), File.ReadAllText(mFolder & "ShapeMap12.0.xml"))

            ' Reset reloads the seed; switching the application then asks: Cancel stays, Yes saves.
            RunEditor(host, Sub(editor)
                                SelectRow(editor.lvShapeMap, "Flowchart: Process")
                                editor.btnReset.PerformClick()
                                Assert.Equal("Process", editor.lvShapeMap.Items.Cast(Of ListViewItem).First(Function(i) i.Text = "Flowchart: Process").SubItems(2).Text)
                                ' Changing cmbApp with unsaved edits raises the question;
                                ' AnswerModal returns its caption and message.
                                Assert.Equal("Edit Shape Map: The shape map has changed. Save the changes?", TestHost.AnswerModal(Sub() editor.cmbApp.SelectedIndex = 1, DialogResult.Cancel))
                                Assert.Equal(0, editor.cmbApp.SelectedIndex)
                                TestHost.AnswerModal(Sub() editor.cmbApp.SelectedIndex = 1, DialogResult.Yes)
                                Assert.True(File.Exists(mFolder & "ShapeMapW12.0.xml"))
                                editor.btnCancel.PerformClick()
                            End Sub)
            ' After Reset and the Yes save, the Excel map matches the seed row for row.
            Assert.Equal(Rows(seed), Rows(mFolder & "ShapeMap12.0.xml"))
        End Using
    End Sub

End Class
