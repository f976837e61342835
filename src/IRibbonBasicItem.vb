''' <summary>
''' What Connect's ribbon callbacks read from an item, and how it follows Visio's window state.
''' </summary>
Friend Interface IRibbonBasicItem
    ReadOnly Property ControlID As String
    Property Enabled As Boolean
    Property Label As String
    Property Screentip As String
    Property Supertip As String
    Property Visible As Boolean
    Sub UpdateEnableState(ByVal visioWindow As Microsoft.Office.Interop.Visio.Window)
End Interface

''' <summary>
''' An item that does something when clicked.
''' </summary>
Friend Interface IRibbonItemWithAction
    Sub ExecuteAction()
End Interface

''' <summary>
''' When an item is enabled: always, by its callback alone, with an active document, or with a
''' selected shape.
''' </summary>
Friend Enum eControlEnabled
    AlwaysActive
    Custom
    DocumentActive
    SelectionActive
End Enum

''' <summary>
''' Decides whether an item is enabled in its current scope.
''' </summary>
Friend Delegate Function CheckScopeCallback() As Boolean

''' <summary>
''' Runs when the item is clicked; it receives the item.
''' </summary>
Friend Delegate Sub RibbonAction(ByVal item As RibbonBasicItem)
