Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Visio
Imports FlowchartConverter.VisioHandle
Imports System.Drawing
Imports System.Reflection
Imports System.Resources
Imports System.Windows.Forms

''' <summary>
''' COM-visible entry point for the add-in. The host loads it through IDTExtensibility2, asks it for
''' ribbon XML through IRibbonExtensibility, and then calls the public ribbon callbacks below by the
''' names given in that XML.
''' </summary>
<System.Runtime.InteropServices.ProgId("Solrivel.FlowchartConverter"), System.Runtime.InteropServices.Guid("DEBB87D6-FEE8-41B4-B3AA-168FB7732377"), System.Runtime.InteropServices.ComVisible(True)> _
Public Class Connect
    Implements Extensibility.IDTExtensibility2
    Implements IRibbonExtensibility
    ''' <summary>
    ''' Declared WithEvents so that Application_MarkerEvent receives the host's marker events. It is
    ''' set only in OnConnection, and every other member reads the application through it, so none
    ''' of them work before connection.
    ''' </summary>
    Private WithEvents mVisApplication As Visio.Application
    ''' <summary>
    ''' One instance is reused for every marker event: SetCommandString overwrites its contents
    ''' before execCommand reads them.
    ''' </summary>
    Private mAddinCommand As New ResolutionAddinCommand
    ''' <summary>
    ''' Last dialog returned by the controller. It is kept so RibbonAction_Convert can refuse to
    ''' open a second convert dialog while this one is still visible.
    ''' </summary>
    Private mConvertForm As SelectRangeForm
    ''' <summary>
    ''' Set only by the ShowConvertLog command. While it is visible it also blocks the convert
    ''' dialog.
    ''' </summary>
    Private mLogForm As ConvertLogForm

    Private ribbon As IRibbonUI
    ''' <summary>
    ''' Keyed by ribbon control Id. The Get* callbacks index it directly, so a control Id from the
    ''' ribbon XML with no entry here raises KeyNotFoundException inside the callback.
    ''' </summary>
    Friend AllRibbonItems As Dictionary(Of String, RibbonBasicItem) = New Dictionary(Of String, RibbonBasicItem)

    Friend ReadOnly Property VisApp As Visio.Application
        Get
            Return mVisApplication
        End Get
    End Property

    Public Sub OnBeginShutdown(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnBeginShutdown

    End Sub

    Public Sub OnAddInsUpdate(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnAddInsUpdate

    End Sub

    Public Sub OnStartupComplete(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnStartupComplete

    End Sub

    ''' <summary>
    ''' If the add-in is unloaded while a conversion is running, host events are switched back on so
    ''' the host is not left with events disabled. Any exception during unload is swallowed.
    ''' </summary>
    Public Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnDisconnection
        Try

            If InConvertProc Then
                mVisApplication.EventsEnabled = True
            End If

        Catch ex As Exception
            'Windowsのアンロード時にエラー発生するため、処理をブロック化
        End Try

    End Sub

    ''' <summary>
    ''' Stores the host application before anything else, because every handler depends on it. It
    ''' then sets the solution ID that the command object uses to recognise marker strings meant for
    ''' this add-in.
    ''' </summary>
    Public Sub OnConnection(ByVal application As Object, ByVal connectMode As Extensibility.ext_ConnectMode, ByVal addInInst As Object, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnConnection
        mVisApplication = DirectCast(application, Visio.Application)
        'uniqueIdはコマンド取得時に使用。
        Try
            mAddinCommand.SolutionID = Constants.SolutionID
        Catch ex As Exception
            'Windowsのアンロード時にエラー発生するため、処理をブロック化
        End Try
    End Sub

    ''' <summary>
    ''' Only context strings that SetCommandString accepts are dispatched; any other marker is
    ''' ignored. Exceptions are shown to the user instead of propagating back into the host's event
    ''' call.
    ''' </summary>
    Private Sub Application_MarkerEvent(ByVal app As Microsoft.Office.Interop.Visio.Application, ByVal SequenceNum As Integer, ByVal ContextString As String) Handles mVisApplication.MarkerEvent
        Try
            If mAddinCommand.SetCommandString(ContextString) Then
                execCommand(mAddinCommand)
            Else

            End If

        Catch ex As Exception
            Call ShowErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches a parsed marker command by the value of its "cmd" key: ShowConvertLog, whose form
    ''' is kept in mLogForm so that the convert button can detect it, EditShapeMap and VersionInfo.
    ''' </summary>
    Private Sub execCommand(ByVal addinCmd As ResolutionAddinCommand)
        Dim app As Visio.Application = mVisApplication

        ' Skipped while the host replays undo or redo, so replayed markers do not reopen the log
        ' window.
        If app.IsUndoingOrRedoing Then
            '実行中でなければ実行
            Return
        End If

        Dim c As New Controller(app)

        Dim cmd As String = addinCmd.GetValue("cmd")

        If cmd = Constants.CMD.ShowConvertLog Then
            Me.mLogForm = c.ShowConvertLog
        ElseIf cmd = Constants.CMD.EditShapeMap Then
            c.EditShapeMap()
        ElseIf cmd = Constants.CMD.VersionInfo Then
            c.VersionInfo()
        End If
    End Sub


    ''' <summary>
    ''' Handler for the convert button. The checks run in a fixed order: a drawing page window must
    ''' exist, then the convert dialog must not be visible, then the log dialog must not be visible.
    ''' Only after all three pass is the range selection dialog opened and remembered.
    ''' </summary>
    Friend Sub RibbonAction_Convert(ByVal ribbonItem As RibbonBasicItem)

        If Not checkWindows() Then
            MessageBox.Show(My.Resources.Ribbon_OnAction_NotFoundDrawingWindow, My.Resources.ThisAddin_Application_MarkerEvent_ErrTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        '■ダイアログ表示
        Dim c As New Controller(mVisApplication)
        ' A form that exists but is hidden does not block; only a visible one does.
        If Me.mConvertForm IsNot Nothing AndAlso Me.mConvertForm.Visible Then
            MessageBox.Show(My.Resources.ThisAddin_Application_MarkerEvent_ErrOpenConvertDialog, My.Resources.ThisAddin_Application_MarkerEvent_ErrTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        If Me.mLogForm IsNot Nothing AndAlso Me.mLogForm.Visible Then
            MessageBox.Show(My.Resources.ThisAddin_Application_MarkerEvent_ErrOpenResultDialog, My.Resources.ThisAddin_Application_MarkerEvent_ErrTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        Me.mConvertForm = c.SelectRange()

    End Sub

    ''' <summary>
    ''' Counts only windows whose type is drawing and whose subtype is page; drawing windows of
    ''' other subtypes are ignored. For example, one page window plus one drawing window of another
    ''' subtype gives a count of 1 and True, and an empty window list gives False.
    ''' </summary>
    Private Function checkWindows() As Boolean
        Dim wins As Visio.Windows = Me.mVisApplication.Windows

        Dim cntWindow As Integer = 0

        If wins.Count > 0 Then
            Dim win As Visio.Window
            For Each win In wins
                If win.Type = VisWinTypes.visDrawing Then
                    If win.SubType = VisWinSubtypes.visPageWin Then
                        '正常
                        cntWindow += 1
                    Else
                        '非対応
                    End If
                End If
            Next
        Else
            'ウィンドウなし
            Return False
        End If

        If cntWindow > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

#Region "Ribbonコールバック"

    ''' <summary>
    ''' Exposes the IRibbonUI captured in Ribbon_Load. It is Nothing until the host has called that
    ''' callback.
    ''' </summary>
    Public ReadOnly Property RibbonUI As IRibbonUI
        Get
            Return Me.ribbon
        End Get
    End Property

    ''' <summary>
    ''' Builds the item objects for the group and the button. It wires the button to
    ''' RibbonAction_Convert and sets a supertip with the version, then returns the embedded ribbon
    ''' XML, or Nothing if no resource has that name.
    ''' </summary>
    Public Function GetCustomUI(ByVal ribbonID As String) As String Implements Microsoft.Office.Core.IRibbonExtensibility.GetCustomUI

        Dim item1 As New RibbonBasicItem("grpFlowchartConverter", eControlEnabled.AlwaysActive, Nothing, Me)
        item1.Visible = True
        item1.Enabled = True
        item1.Label = My.Resources.Const_ProductName

        Dim btn1 As New RibbonButtonItem("btnConvert", eControlEnabled.AlwaysActive, Nothing, Me)
        btn1.Visible = True
        btn1.Enabled = True
        btn1.Label = My.Resources.Const_Toolbar_ExcelConvert
        btn1.OnControlAction = AddressOf Me.RibbonAction_Convert
        ' The supertip is the message, a blank line, and then " Version " followed by the text of
        ' GetVersionInfo.
        btn1.Supertip = My.Resources.Convert_Supertip_Msg & vbCrLf & vbCrLf & " Version " & GetVersionInfo()


        Return GetResourceText("FlowchartConverter.Ribbon1.xml")
    End Function


    ''' <summary>
    ''' Ribbon onLoad callback. The host calls it once, and the UI object is kept so the RibbonUI
    ''' property can return it.
    ''' </summary>
    Public Sub Ribbon_Load(ByVal ribbonUI As IRibbonUI)
        'Ribbonの生成 
        Me.ribbon = ribbonUI
    End Sub

    ''' <summary>
    ''' Looks the name up in the resources and prefers an Icon over an Image with the same name. It
    ''' returns Nothing when neither type matches, and the control then shows no image.
    ''' </summary>
    Public Function GetImage(ByVal imageName As String) As stdole.IPictureDisp
        Dim rm As ResourceManager = My.Resources.ResourceManager
        Dim ico As Icon = TryCast(rm.GetObject(imageName), Icon)
        If ico IsNot Nothing Then
            Return PictureConverter.IconToPictureDisp(ico)
        Else
            Dim img As Image = TryCast(rm.GetObject(imageName), Image)
            If img IsNot Nothing Then
                Return PictureConverter.ImageToPictureDisp(img)
            End If
        End If
        Return Nothing
    End Function

    Public Function GetEnabled(ByVal control As IRibbonControl) As Boolean
        Return AllRibbonItems(control.Id).Enabled
    End Function
    Public Function GetVisible(ByVal control As IRibbonControl) As Boolean
        Return AllRibbonItems(control.Id).Visible
    End Function
    Public Function GetLabel(ByVal control As IRibbonControl) As String
        Return AllRibbonItems(control.Id).Label
    End Function

    Public Function GetSupertip(ByVal control As IRibbonControl) As String
        Return AllRibbonItems(control.Id).Supertip
    End Function

    ''' <summary>
    ''' Only items that implement IRibbonItemWithAction react to a click; others are ignored.
    ''' </summary>
    Public Sub ExecuteItemOnAction(ByVal control As IRibbonControl)
        If TypeOf AllRibbonItems(control.Id) Is IRibbonItemWithAction Then
            DirectCast(AllRibbonItems(control.Id), IRibbonItemWithAction).ExecuteAction()
        End If
    End Sub

#End Region

#Region "ユーティリティ"
    ''' <summary>
    ''' The first manifest resource whose name matches without regard to case wins. The method
    ''' returns Nothing when none matches.
    ''' </summary>
    Private Shared Function GetResourceText(ByVal resourceName As String) As String
        Dim asm As Assembly = Assembly.GetExecutingAssembly()
        Dim resourceNames() As String = asm.GetManifestResourceNames()
        For i As Integer = 0 To resourceNames.Length - 1
            If String.Compare(resourceName, resourceNames(i), StringComparison.OrdinalIgnoreCase) = 0 Then
                Using resourceReader As IO.StreamReader = New IO.StreamReader(asm.GetManifestResourceStream(resourceNames(i)))
                    If resourceReader IsNot Nothing Then
                        Return resourceReader.ReadToEnd()
                    End If
                End Using
            End If
        Next
        Return Nothing
    End Function

#End Region

End Class
