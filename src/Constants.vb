Class Constants
    Public Const AddonName As String = "QueueMarkerEvent"
    ''' <summary>
    ''' SolutionID fills the /sid= part of the marker-event string that Controller queues, and a CMD
    ''' name fills /cmd=.
    ''' </summary>
    Public Const SolutionID As String = "Solrivel.FlowchartConverter"
    Public Const LocalAppDataFolder As String = "Solrivel\FlowchartConverter"
    Public Const ToolbarCategory As String = "Solrivel Tools"
    Public Const ProductRegKey As String = "FlowchartConverter"

    ''' <summary>
    ''' Menu, Toolbar, Master, Page and Layer hold no members and act only as name groups.
    ''' </summary>
    Public Class Menu
    End Class

    Public Class Toolbar
    End Class

    ''' <summary>
    ''' Command names carried in marker events. ShowConvertLog is queued after a conversion so that
    ''' the log form opens once the current command has finished.
    ''' </summary>
    Public Class CMD
        Public Const CreateMenu As String = "CreateMenu"
        Public Const OfficeConvert As String = "FlowchartConvert"
        Public Const OfficeConvert_fromToolbar As String = "FlowchartConvert_fromToolbar"
        Public Const ShapeOptimization As String = "ShapeOptimization"
        Public Const EditShapeMap As String = "EditShapeMap"
        Public Const VersionInfo As String = "VersionInfo"

        Public Const ClearVisioEvents As String = "ClearVisioEvents"
        Public Const ShowConvertLog As String = "ShowConvertLog"
    End Class

    Public Class Master
    End Class

    Public Class Page
    End Class

    Public Class Layer
    End Class

    Public Class UserCell
        Public Const ShapeKind As String = "ShapeKind"
    End Class

    Public Class ShapeKind
        Public Const ConvertInfo As String = "Solrivel.FlowchartConverter.ConvertInfo"
    End Class

    ''' <summary>
    ''' File names used by the add-in; the ShapeMap names carry version strings such as 11.0 and
    ''' 12.0, like those GetAppVersion returns in EditShapeMap.
    ''' </summary>
    Public Class File
        Public Const ShapeMap11 As String = "ShapeMap11.0.xml"
        Public Const ShapeMap12 As String = "ShapeMap12.0.xml"
        Public Const ShapeMap15 As String = "ShapeMap15.0.xml"
        Public Const ShapeMapW12 As String = "ShapeMapW12.0.xml"
        Public Const StencilInfo As String = "StencilInfo.xml"
        Public Const VisioEventsEnableExe As String = "VisioEventsEnable.exe"
        Public Const ProductIcon As String = "FCC.ico"
        Public Const UserDefaults As String = "Solrivel.FlowchartConverter.prefs"
    End Class
End Class
