Imports System.Xml.Linq
Imports Microsoft.Office.Core
Imports Res = FlowchartConverter.My.Resources.Resources

''' <summary>
''' The add-in's start through Connect as the host calls it: the ribbon and its callbacks, the
''' Convert button's guards and the marker commands.
''' </summary>
Public Class AddinTests

    ''' <summary>Records the controls the add-in invalidates.</summary>
    Private Class RibbonUI
        Implements IRibbonUI
        ''' <summary>
        ''' Each Invalidate adds "*" and each InvalidateControl adds the control's id, in call
        ''' order. A test can then assert exactly which invalidations the add-in made.
        ''' </summary>
        Public ReadOnly Invalidated As New List(Of String)
        Public Sub Invalidate() Implements IRibbonUI.Invalidate
            Invalidated.Add("*")
        End Sub
        Public Sub InvalidateControl(ControlID As String) Implements IRibbonUI.InvalidateControl
            Invalidated.Add(ControlID)
        End Sub
    End Class

    ''' <summary>
    ''' Only Id is set; Context and Tag stay Nothing for the callbacks under test.
    ''' </summary>
    Private Class RibbonControl
        Implements IRibbonControl
        Public Sub New(id As String)
            Me.Id = id
        End Sub
        Public ReadOnly Property Id As String Implements IRibbonControl.Id
        Public ReadOnly Property Context As Object Implements IRibbonControl.Context
        Public ReadOnly Property Tag As String Implements IRibbonControl.Tag
    End Class

    ''' <summary>Calls the callback that the element's attribute names, for that element's control.</summary>
    Private Shared Function Callback(host As TestHost, el As XElement, attr As String) As Object
        ' If the element lacks the attribute, Attribute returns Nothing and .Value throws. Each
        ' call below therefore also checks that the XML names that callback.
        Return CallByName(host.Addin, el.Attribute(attr).Value, CallType.Method, New RibbonControl(el.@id))
    End Function

    <Fact>
    Public Sub RibbonLoadsAndItsCallbacksAnswer()
        Using host As New TestHost
            Dim xml = XElement.Parse(host.Addin.GetCustomUI("Microsoft.Visio.Drawing"))
            Dim ui As New RibbonUI
            ' The onLoad callback is called by name with the recording UI, as a host would.
            ' Assert.Same then shows that the add-in keeps that very object.
            CallByName(host.Addin, xml.@onLoad, CallType.Method, ui)
            Assert.Same(ui, host.Addin.RibbonUI)
            ' Single() requires exactly one group holding exactly one button, so adding another
            ' group or button to the XML fails this test here.
            Dim group = xml.Descendants(xml.Name.Namespace + "group").Single()
            Dim button = group.Elements(xml.Name.Namespace + "button").Single()
            Assert.Equal(Res.Const_ProductName, CStr(Callback(host, group, "getLabel")))
            Assert.True(CBool(Callback(host, group, "getVisible")))
            Assert.Equal(Res.Const_Toolbar_ExcelConvert, CStr(Callback(host, button, "getLabel")))
            ' The supertip must end with a blank line and the assembly's version, so the shown
            ' version follows the build.
            Assert.EndsWith(vbCrLf & vbCrLf & " Version " & GetType(Connect).Assembly.GetName().Version.ToString(), CStr(Callback(host, button, "getSupertip")))
            Assert.True(CBool(Callback(host, button, "getVisible")))
            Assert.True(CBool(Callback(host, button, "getEnabled")))
            ' loadImage is called with the image attribute's value, not with a control.
            Dim picture = CallByName(host.Addin, xml.@loadImage, CallType.Method, button.@image)
            Assert.NotNull(DirectCast(picture, stdole.StdPicture).Image)

            ' A changed state invalidates its control, and the callback then reads it back.
            host.Addin.AllRibbonItems(button.@id).Enabled = False
            ' Setting Enabled through AllRibbonItems must invalidate that button's id exactly
            ' once, and must not invalidate the whole ribbon ("*").
            Assert.Equal({button.@id}, ui.Invalidated)
            Assert.False(CBool(Callback(host, button, "getEnabled")))
        End Using
    End Sub

    <Fact>
    Public Sub ConvertWarnsInItsOrderElseOpensTheDialog()
        Using host As New TestHost
            ' The ribbon is built before clicking, as Visio does on start; the XML itself is not
            ' used.
            host.Addin.GetCustomUI("Microsoft.Visio.Drawing")
            Dim title = Res.ThisAddin_Application_MarkerEvent_ErrTitle & ": "
            Dim convert As Action = Sub() host.Addin.ExecuteItemOnAction(New RibbonControl("btnConvert"))
            ' With no drawing open, Convert must show the not-found message behind the error title
            ' and open no range dialog.
            host.App.ActiveDocument.Close()
            Assert.Equal(title & Res.Ribbon_OnAction_NotFoundDrawingWindow, TestHost.AnswerModal(convert))
            Assert.Empty(TestHost.OpenForms(Of SelectRangeForm)())

            ' With a drawing open, convert() returns while the range dialog stays open, and that
            ' dialog's owner is the host window.
            host.App.Documents.Add("")
            convert()
            Dim dialog = TestHost.OpenForms(Of SelectRangeForm)().Single()
            Assert.Same(host.Window, dialog.Owner)
            ' A second click while the dialog is open must warn instead of opening a second
            ' dialog.
            Assert.Equal(title & Res.ThisAddin_Application_MarkerEvent_ErrOpenConvertDialog, TestHost.AnswerModal(convert))

            ' With the dialog closed, a visible log window blocks instead.
            dialog.Close()
            ' ConvertLogs is a shared global, so the Finally resets it to keep it out of other
            ' tests.
            _Globals.ConvertLogs = New ConvertLogs
            Try
                ' The ShowConvertLog marker command is queued with the add-in's own solution id,
                ' and the log window is then waited for with PumpUntil.
                host.App.QueueMarkerEvent(String.Format("/sid={0} /cmd={1}", Constants.SolutionID, Constants.CMD.ShowConvertLog))
                Assert.True(TestHost.PumpUntil(Function() TestHost.OpenForms(Of ConvertLogForm)().Any()))
                ' With the log window open, Convert warns with the result-dialog message and again
                ' opens no range dialog.
                Assert.Equal(title & Res.ThisAddin_Application_MarkerEvent_ErrOpenResultDialog, TestHost.AnswerModal(convert))
                Assert.Empty(TestHost.OpenForms(Of SelectRangeForm)())
            Finally
                _Globals.ConvertLogs = Nothing
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub MarkerCommandsRunOnlyForOurSid()
        Using host As New TestHost
            ' queue sends a VersionInfo marker with the given sid and returns what AnswerModal
            ' gives back for it.
            Dim queue = Function(sid As String) TestHost.AnswerModal(Sub() host.App.QueueMarkerEvent(String.Format("/sid={0} /cmd={1}", sid, Constants.CMD.VersionInfo)))
            ' A foreign sid must show no message box, so AnswerModal yields Nothing.
            Assert.Null(queue("Other"))
            ' Our own sid must show the product name, a colon and the assembly version.
            Dim box = queue(Constants.SolutionID)
            Assert.StartsWith(Res.Const_ProductName & ": ", box)
            Assert.Contains("Version " & GetType(Connect).Assembly.GetName().Version.ToString(), box)
        End Using
    End Sub

End Class
