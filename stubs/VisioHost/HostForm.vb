' Stand-in for the Visio application window: it starts the add-in on the stand-in Visio, shows the add-in's
' ribbon group, drawing and marker buttons and the active page's shapes, and raises the application events.
Imports System.Drawing
Imports System.Globalization
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports FlowchartConverter
Imports Visio = Microsoft.Office.Interop.Visio

''' <summary>The host window: Visio's part and no more.</summary>
Public Class HostForm
    Inherits Form

    Private Shared ReadOnly mColumns As String() = {"Sel", "Name", "Master", "Text", "PinX (in)", "PinY (in)", "Width (in)", "Height (in)", "Begin glued to", "End glued to"}

    Private ReadOnly mApp As Visio.Application
    Private ReadOnly mAddin As New Connect
    Private ReadOnly mXml As XElement
    ''' <summary>The ribbon controls by id, each with the XML element that describes it.</summary>
    Private ReadOnly mControls As New Dictionary(Of String, Tuple(Of XElement, Control))
    Private ReadOnly mToolTip As New ToolTip With {.ShowAlways = True}
    Private WithEvents mShapeList As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True, .HideSelection = False}
    Private ReadOnly mMarker As New TextBox With {.Width = 400}
    ''' <summary>What the list shows now; it is rebuilt only when this changes.</summary>
    Private mListed As String
    Private mFilling As Boolean

    <STAThread>
    Public Shared Sub Main()
        Application.EnableVisualStyles()
        HostStandIns.StandInInstallation.Install()
        Application.Run(New HostForm)
    End Sub

    Public Sub New()
        Text = "VisioHost"
        Size = New Size(1000, 600)
        mApp = New Visio.Application
        mApp.WindowHandle32 = CInt(Handle)
        mApp.Documents.Add("")
        mAddin.OnConnection(mApp, Extensibility.ext_ConnectMode.ext_cm_Startup, Nothing, Nothing)
        mAddin.OnStartupComplete(Nothing)
        mXml = XElement.Parse(mAddin.GetCustomUI("Microsoft.Visio.Drawing"))
        Callback(mXml.@onLoad, New RibbonUI(Me))

        Dim bar As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        Dim ns = mXml.Name.Namespace
        ' Only button elements directly inside a group become controls here; Office also renders
        ' other customUI controls, such as toggleButton, menu or splitButton, and this host skips
        ' them.
        For Each g In mXml.Descendants(ns + "group")
            Dim buttons As New List(Of Control)
            For Each b In g.Elements(ns + "button")
                Dim id = b.@id, large = b.@size = "large"
                ' Every button here puts its image above its text. In Office only large buttons do
                ' that, and normal-size buttons show a small image beside the label.
                Dim btn As New Button With {.Size = New Size(If(large, 100, 80), If(large, 70, 26)), .TextImageRelation = TextImageRelation.ImageAboveText}
                AddHandler btn.Click, Sub() Callback(b.@onAction, New RibbonControl(id))
                mControls(id) = Tuple.Create(b, CType(btn, Control))
                buttons.Add(btn)
            Next
            mControls(g.@id) = Tuple.Create(g, CType(Box("", buttons.ToArray()), Control))
            bar.Controls.Add(mControls(g.@id).Item2)
        Next
        ReadControls()

        Dim newDrawing As New Button With {.Text = "New drawing", .AutoSize = True}
        AddHandler newDrawing.Click, Sub() mApp.Documents.Add("")
        Dim closeDrawing As New Button With {.Text = "Close drawing", .AutoSize = True}
        AddHandler closeDrawing.Click, Sub() If mApp.ActiveDocument IsNot Nothing Then mApp.ActiveDocument.Close()
        bar.Controls.Add(Box("Drawing", newDrawing, closeDrawing))
        Dim run As New Button With {.Text = "Run", .AutoSize = True}
        AddHandler run.Click, Sub() mApp.QueueMarkerEvent(mMarker.Text)
        bar.Controls.Add(Box("Run add-on QueueMarkerEvent", mMarker, run))

        For Each c In mColumns
            mShapeList.Columns.Add(c, If(c = "Sel", 30, 90))
        Next
        Controls.Add(mShapeList)
        Controls.Add(bar)
        AddHandler Application.Idle, AddressOf OnIdle
    End Sub

    ''' <summary>A labelled box laying out the controls in a row.</summary>
    Private Shared Function Box(label As String, ParamArray controls As Control()) As GroupBox
        Dim row As New FlowLayoutPanel With {.AutoSize = True, .WrapContents = False, .Location = New Point(6, 18)}
        row.Controls.AddRange(controls)
        Dim result As New GroupBox With {.Text = label, .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink}
        result.Controls.Add(row)
        Return result
    End Function

    ''' <summary>Calls the add-in's callback of that name; no name, no call.</summary>
    Private Function Callback(name As String, ParamArray args As Object()) As Object
        If String.IsNullOrEmpty(name) Then Return Nothing
        Return CallByName(mAddin, name, CallType.Method, args)
    End Function

    ''' <summary>An attribute through its get callback when the XML names one, else the attribute itself.</summary>
    Private Function Read(el As XElement, name As String, Optional missing As Object = Nothing) As Object
        Dim getter = el.Attribute("get" & Char.ToUpperInvariant(name(0)) & name.Substring(1))
        If getter IsNot Nothing Then Return Callback(getter.Value, New RibbonControl(el.@id))
        Dim attr = el.Attribute(name)
        Return If(attr Is Nothing, missing, attr.Value)
    End Function

    Friend Sub ReadControls()
        For Each id In mControls.Keys.ToList()
            ReadControl(id)
        Next
    End Sub

    ''' <summary>Re-reads a control's label, supertip, visible, enabled and image from the XML and its callbacks.</summary>
    Friend Sub ReadControl(id As String)
        Dim entry As Tuple(Of XElement, Control) = Nothing
        If Not mControls.TryGetValue(id, entry) Then Return
        Dim el = entry.Item1, c = entry.Item2
        c.Text = CStr(Read(el, "label", ""))
        mToolTip.SetToolTip(c, CStr(Read(el, "supertip")))
        c.Visible = CBool(Read(el, "visible", True))
        c.Enabled = CBool(Read(el, "enabled", True))
        ' A button's image comes only from its image attribute through loadImage. Office also
        ' takes getImage callbacks and imageMso, and this host ignores both.
        If TypeOf c Is Button AndAlso el.@image IsNot Nothing Then
            Try
                DirectCast(c, Button).Image = DirectCast(Callback(mXml.@loadImage, el.@image), stdole.StdPicture).Image
            Catch ex As Exception
                DirectCast(c, Button).Image = Nothing
            End Try
        End If
    End Sub

    ''' <summary>The top-level shapes of the active window's page; none without a window.</summary>
    Private Function PageShapes() As List(Of Visio.Shape)
        Dim win = mApp.ActiveWindow
        If win Is Nothing OrElse win.Page Is Nothing Then Return New List(Of Visio.Shape)
        Return win.Page.Shapes.Cast(Of Visio.Shape).ToList()
    End Function

    ''' <summary>A shape's row: selected mark, name, master, text, pin and size in inches, glued ends of a 1-D shape.</summary>
    Private Function ShapeRow(s As Visio.Shape) As String()
        Dim selected = mApp.ActiveWindow.Selection.Cast(Of Visio.Shape).Contains(s)
        Dim inch = Function(cell As String) s.Cells(cell).ResultIU.ToString("0.00", CultureInfo.InvariantCulture)
        Dim glued = Function(cell As String) If(s.OneD AndAlso s.Cells(cell).GlueTarget IsNot Nothing, s.Cells(cell).GlueTarget.Name, "")
        Return {If(selected, "*", ""), s.Name, If(s.Master Is Nothing, "", s.Master.NameU), If(s.Text, "").Replace(vbCr, " / ").Replace(vbLf, " / "),
                inch("PinX"), inch("PinY"), inch("Width"), inch("Height"), glued("BeginX"), glued("EndX")}
    End Function

    Private Sub OnIdle(sender As Object, e As EventArgs)
        mApp.RaiseVisioIsIdle()
        Dim shapes = PageShapes()
        Dim rows = shapes.ConvertAll(AddressOf ShapeRow)
        Dim page = If(mApp.ActiveWindow Is Nothing, Nothing, mApp.ActiveWindow.Page)
        Dim caption = "VisioHost" & If(page Is Nothing, "", " - " & page.Document.Name & " / " & page.Name)
        Dim listing = caption & vbLf & String.Join(vbLf, rows.Select(Function(r) String.Join(vbTab, r)))
        If listing = mListed Then Return
        mListed = listing
        Text = caption
        mFilling = True
        mShapeList.BeginUpdate()
        mShapeList.Items.Clear()
        For i = 0 To shapes.Count - 1
            Dim item = mShapeList.Items.Add(New ListViewItem(rows(i)) With {.Tag = shapes(i)})
            item.Selected = rows(i)(0) = "*"
        Next
        mShapeList.EndUpdate()
        mFilling = False
    End Sub

    ''' <summary>Selecting rows selects their shapes in the active window.</summary>
    Private Sub ShapeList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles mShapeList.SelectedIndexChanged
        Dim win = mApp.ActiveWindow
        If mFilling OrElse win Is Nothing Then Return
        win.DeselectAll()
        For Each item As ListViewItem In mShapeList.SelectedItems
            win.Select(item.Tag, Visio.VisSelectArgs.visSelect)
        Next
    End Sub

    Protected Overrides Sub OnActivated(e As EventArgs)
        MyBase.OnActivated(e)
        mApp.RaiseAppObjActivated()
        If mApp.ActiveWindow IsNot Nothing Then mApp.ActiveWindow.Activate()
    End Sub

    Protected Overrides Sub OnResizeEnd(e As EventArgs)
        MyBase.OnResizeEnd(e)
        mApp.RaiseWindowChanged(mApp.Window)
    End Sub

    ''' <summary>Prints the page's shapes, then shuts the add-in down as Visio does.</summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        RemoveHandler Application.Idle, AddressOf OnIdle
        Console.WriteLine(String.Join(vbTab, mColumns))
        For Each row In PageShapes().ConvertAll(AddressOf ShapeRow)
            Console.WriteLine(String.Join(vbTab, row))
        Next
        mAddin.OnBeginShutdown(Nothing)
        mAddin.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
        MyBase.OnFormClosed(e)
    End Sub
End Class
