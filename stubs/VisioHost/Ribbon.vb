' Stand-in for the ribbon objects the host hands to the add-in's callbacks: IRibbonUI and IRibbonControl.
Imports Microsoft.Office.Core

''' <summary>Passes invalidation back to the host window, which re-reads the controls through their callbacks.</summary>
Public Class RibbonUI
    Implements IRibbonUI

    Private ReadOnly mHost As HostForm

    Public Sub New(host As HostForm)
        mHost = host
    End Sub

    Public Sub Invalidate() Implements IRibbonUI.Invalidate
        mHost.ReadControls()
    End Sub

    Public Sub InvalidateControl(ControlID As String) Implements IRibbonUI.InvalidateControl
        mHost.ReadControl(ControlID)
    End Sub
End Class

''' <summary>The control a callback is called for; it carries only the Id.</summary>
Public Class RibbonControl
    Implements IRibbonControl

    Public Sub New(id As String)
        Me.Id = id
    End Sub

    Public ReadOnly Property Id As String Implements IRibbonControl.Id
    Public ReadOnly Property Context As Object Implements IRibbonControl.Context
    Public ReadOnly Property Tag As String Implements IRibbonControl.Tag
End Class
