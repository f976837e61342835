' Stand-in for Microsoft.Office.Core: the ribbon interfaces and the AutoShape type enum the add-in uses.
Namespace Global.Microsoft.Office.Core

    Public Interface IRibbonExtensibility
        Function GetCustomUI(RibbonID As String) As String
    End Interface

    Public Interface IRibbonUI
        Sub Invalidate()
        Sub InvalidateControl(ControlID As String)
    End Interface

    Public Interface IRibbonControl
        ReadOnly Property Id As String
        ReadOnly Property Context As Object
        ReadOnly Property Tag As String
    End Interface

    Public Enum MsoAutoShapeType
        msoShapeRectangle = 1
    End Enum

End Namespace
