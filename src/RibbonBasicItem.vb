Partial Friend Class RibbonBasicItem
    Implements IRibbonBasicItem

#Region "プロパティ"

#Region "ControlID"
    ''' <summary>
    ''' Empty for items built with the parameterless constructor. invalidateControl passes this
    ''' id to IRibbonUI.InvalidateControl, so it must match the control's id in the ribbon XML.
    ''' </summary>
    Private _controlID As String = ""
    Public ReadOnly Property ControlID() As String Implements IRibbonBasicItem.ControlID
        Get
            Return _controlID
        End Get
    End Property
#End Region

#Region "Enabled"
    Private _enabled As Boolean = False
    ''' <summary>
    ''' Each setter in this region stores the value and invalidates the ribbon control only when
    ''' the value actually changes. Repeated assignments of the same state therefore trigger no
    ''' ribbon refresh.
    ''' </summary>
    Public Property Enabled() As Boolean Implements IRibbonBasicItem.Enabled
        Get
            Return _enabled
        End Get
        Set(ByVal value As Boolean)
            If _enabled <> value Then
                _enabled = value
                invalidateControl()
            End If
        End Set
    End Property
#End Region

#Region "Label"
    Private _label As String = Nothing
    Public Overloads Property Label() As String Implements IRibbonBasicItem.Label
        Get
            Return _label
        End Get
        Set(ByVal value As String)
            ' VB's string <> treats Nothing and an empty string as equal. Assigning "" while
            ' _label is Nothing therefore neither stores it nor invalidates, and the getter
            ' keeps returning Nothing.
            If _label <> value Then
                _label = value
                invalidateControl()
            End If
        End Set
    End Property
#End Region

#Region "Screentip"
    Private _screentip As String = Nothing
    Public Property Screentip() As String Implements IRibbonBasicItem.Screentip
        Get
            Return _screentip
        End Get
        Set(ByVal value As String)
            If _screentip <> value Then
                _screentip = value
                invalidateControl()
            End If
        End Set
    End Property
#End Region

#Region "Supertip"
    Private _supertip As String = Nothing
    Public Property Supertip() As String Implements IRibbonBasicItem.Supertip
        Get
            Return _supertip
        End Get
        Set(ByVal value As String)
            If _supertip <> value Then
                _supertip = value
                invalidateControl()
            End If
        End Set
    End Property
#End Region

#Region "Visible"
    Private _visible As Boolean = False
    Public Property Visible() As Boolean Implements IRibbonBasicItem.Visible
        Get
            Return _visible
        End Get
        Set(ByVal value As Boolean)
            If _visible <> value Then
                _visible = value
                invalidateControl()
            End If
        End Set
    End Property

#End Region

#Region "Sub invalidateControl()"
    ''' <summary>
    ''' Does nothing when there is no owning Connect or its RibbonUI is Nothing, as for items
    ''' made with the parameterless constructor. The property value has already been stored by
    ''' then either way.
    ''' </summary>
    Private Sub invalidateControl()
        If _connect IsNot Nothing AndAlso _connect.RibbonUI IsNot Nothing Then
            Me._connect.RibbonUI.InvalidateControl(Me._controlID)
        End If
    End Sub
#End Region

#End Region

#Region "コンストラクタ、初期化"

#Region "コンストラクタ"
    Friend Sub New()
        'Do nothing.
    End Sub
    ''' <summary>
    ''' All fields are assigned before VisioEvents_Connect runs and before the item is added to
    ''' ownerConnect.AllRibbonItems under its control id. ownerConnect must not be Nothing,
    ''' because its AllRibbonItems is read directly.
    ''' </summary>
    Friend Sub New(ByVal itemControlID As String, _
                   ByVal enabledState As eControlEnabled, _
                   ByVal scopeCallback As CheckScopeCallback, _
                   ByVal ownerConnect As Connect)
        _controlID = itemControlID
        _enabledState = enabledState
        _checkScopeCallback = scopeCallback
        _connect = ownerConnect
        VisioEvents_Connect()
        ownerConnect.AllRibbonItems.Add(itemControlID, Me)
    End Sub
#End Region

#End Region

#Region "Enabled更新"
    ''' <summary>
    ''' Defaults to AlwaysActive, for which UpdateEnableState never changes Enabled.
    ''' </summary>
    Private _enabledState As eControlEnabled = eControlEnabled.AlwaysActive
    Private _checkScopeCallback As CheckScopeCallback = Nothing
    Private _connect As Connect

    ''' <summary>
    ''' For AlwaysActive items, Enabled is left as other code set it. For every other mode it is
    ''' recomputed from the window through getState, and the Enabled setter then invalidates the
    ''' ribbon only if the result differs.
    ''' </summary>
    Friend Sub UpdateEnableState(ByVal visioWindow As Microsoft.Office.Interop.Visio.Window)
        If _enabledState = eControlEnabled.AlwaysActive Then
            Return
        End If
        Me.Enabled = getState(visioWindow)
    End Sub
    ''' <summary>
    ''' Explicit interface implementation that forwards to the Friend method, so calls through
    ''' the interface get the same AlwaysActive short-circuit.
    ''' </summary>
    Private Sub IRibbonBasicItem_UpdateEnableState(ByVal visioWindow As Microsoft.Office.Interop.Visio.Window) Implements IRibbonBasicItem.UpdateEnableState
        Me.UpdateEnableState(visioWindow)
    End Sub

    ''' <summary>
    ''' Custom lets the callback alone decide and ignores the window. DocumentActive needs a
    ''' window with a document, and SelectionActive needs a primary selected shape. In those two
    ''' modes a missing callback means True once the condition holds, whereas Custom without a
    ''' callback yields False.
    ''' </summary>
    Private Function getState(ByVal visioWindow As Microsoft.Office.Interop.Visio.Window) As Boolean
        Dim result As Boolean = False
        Select Case _enabledState
            Case eControlEnabled.Custom
                If _checkScopeCallback IsNot Nothing Then
                    result = _checkScopeCallback.Invoke()
                End If

            Case eControlEnabled.DocumentActive
                ' A Nothing window, for example an ActiveWindow of Nothing passed in from the
                ' idle handler, leaves the result False.
                If visioWindow IsNot Nothing Then
                    If visioWindow.Document IsNot Nothing Then
                        If _checkScopeCallback IsNot Nothing Then
                            result = _checkScopeCallback.Invoke()
                        Else
                            result = True
                        End If
                    End If
                End If

            Case eControlEnabled.SelectionActive
                If visioWindow IsNot Nothing Then
                    Dim selection = visioWindow.Selection
                    If selection IsNot Nothing Then
                        Dim shape As Microsoft.Office.Interop.Visio.Shape = Nothing
                        If selection.Count > 0 Then
                            shape = selection.PrimaryItem
                        Else
                            ' The IterationMode is changed only when the selection is empty.
                            ' Whichever branch ran, it is the PrimaryItem read just after the
                            ' If that decides the result.
                            selection.IterationMode = Microsoft.Office.Interop.Visio.VisSelectMode.visSelModeOnlySub
                        End If
                        shape = selection.PrimaryItem
                        If shape IsNot Nothing Then
                            If _checkScopeCallback IsNot Nothing Then
                                result = _checkScopeCallback.Invoke()
                            Else
                                result = True
                            End If
                        End If
                    End If
                End If

            ' Any other eControlEnabled value yields False, including AlwaysActive, although
            ' UpdateEnableState returns before getState is reached in that case.
            Case Else
                result = False
        End Select
        Return result
    End Function
#End Region

#Region "イベント"
    ''' <summary>
    ''' Dirty flag shared by the handlers below. Window, selection, modal and activation events
    ''' only set it, and VisioIsIdle consumes it, so a burst of events leads to a single
    ''' recomputation at the next idle.
    ''' </summary>
    Dim _update As Boolean
    ''' <summary>
    ''' Only markers with a Nothing or blank context string request an update; markers that
    ''' carry text are ignored.
    ''' </summary>
    Private Sub VisioApplication_MarkerEvent(ByVal visioApplication As Microsoft.Office.Interop.Visio.Application, ByVal SequenceNum As Integer, ByVal ContextString As String)
        If ContextString Is Nothing OrElse ContextString.Trim() = String.Empty Then
            _update = True
        End If
    End Sub
    ''' <summary>
    ''' The flag is cleared only after the update. If UpdateEnableState throws, the flag stays
    ''' set and the next idle event tries again.
    ''' </summary>
    Private Sub VisioApplication_VisioIsIdle(ByVal visioApplication As Microsoft.Office.Interop.Visio.Application)
        If _update Then
            UpdateEnableState(visioApplication.ActiveWindow)
            _update = False
        End If
    End Sub
    Private Sub VisioApplication_AfterModal(ByVal visioApplication As Microsoft.Office.Interop.Visio.Application)
        _update = True
    End Sub
    Private Sub VisioApplication_AppObjActivated(ByVal visioApplication As Microsoft.Office.Interop.Visio.Application)
        _update = True
    End Sub
    Private Sub VisioApplication_WindowActivated(ByVal visioWindow As Microsoft.Office.Interop.Visio.Window)
        _update = True
    End Sub
    Private Sub VisioApplication_WindowChanged(ByVal visioWindow As Microsoft.Office.Interop.Visio.Window)
        _update = True
    End Sub
    Private Sub VisioApplication_SelectionChanged(ByVal visioWindow As Microsoft.Office.Interop.Visio.Window)
        _update = True
    End Sub
    Private Sub VisioApplication_WindowOpened(ByVal visioWindow As Microsoft.Office.Interop.Visio.Window)
        _update = True
    End Sub

    Private Sub VisioApplication_BeforeWindowClosed(ByVal visioWindow As Microsoft.Office.Interop.Visio.Window)
        _update = True
    End Sub
#End Region

End Class

''' <summary>
''' Ribbon button that adds a click action to the enable and visibility handling it inherits.
''' Its long constructor registers the item exactly as the base constructor does.
''' </summary>
Friend Class RibbonButtonItem
    Inherits RibbonBasicItem
    Implements IRibbonItemWithAction

    Friend Sub New()
        'Do nothing.
    End Sub
    Friend Sub New(ByVal itemControlID As String, _
                   ByVal enabledState As eControlEnabled, _
                   ByVal scopeCallback As CheckScopeCallback, _
                   ByVal ownerConnect As Connect)
        MyBase.New(itemControlID, _
                   enabledState, _
                   scopeCallback, _
                   ownerConnect)
    End Sub

    ''' <summary>
    ''' Assigned after construction. ExecuteAction passes this item to it, so a handler can read
    ''' ControlID to tell buttons apart, and execution does nothing while the action is Nothing.
    ''' </summary>
    Friend OnControlAction As RibbonAction

    Public Sub ExecuteAction() Implements IRibbonItemWithAction.ExecuteAction
        If Me.OnControlAction IsNot Nothing Then
            Me.OnControlAction.Invoke(Me)
        End If
    End Sub

End Class
