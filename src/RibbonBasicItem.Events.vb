''' <summary>
''' Hooks the item's Visio event handlers to the application of its Connect.
''' </summary>
Partial Friend Class RibbonBasicItem
    Private mVisioApplication As Microsoft.Office.Interop.Visio.Application

    ''' <summary>
    ''' Does nothing when there is no Connect or it is not connected to Visio yet.
    ''' </summary>
    Private Sub VisioEvents_Connect()
        If _connect Is Nothing OrElse _connect.VisApp Is Nothing Then Return
        mVisioApplication = _connect.VisApp
        AddHandler mVisioApplication.MarkerEvent, AddressOf VisioApplication_MarkerEvent
        AddHandler mVisioApplication.VisioIsIdle, AddressOf VisioApplication_VisioIsIdle
        AddHandler mVisioApplication.AfterModal, AddressOf VisioApplication_AfterModal
        AddHandler mVisioApplication.AppObjActivated, AddressOf VisioApplication_AppObjActivated
        AddHandler mVisioApplication.WindowActivated, AddressOf VisioApplication_WindowActivated
        AddHandler mVisioApplication.WindowChanged, AddressOf VisioApplication_WindowChanged
        AddHandler mVisioApplication.SelectionChanged, AddressOf VisioApplication_SelectionChanged
        AddHandler mVisioApplication.WindowOpened, AddressOf VisioApplication_WindowOpened
        AddHandler mVisioApplication.BeforeWindowClosed, AddressOf VisioApplication_BeforeWindowClosed
    End Sub
End Class
