Imports Visio = Microsoft.Office.Interop.Visio

''' <summary>
''' The source range's page setup, applied to the diagram page.
''' </summary>
Public Interface IPageSetupData
    Property ConvertLogs As ConvertLogs
    Sub ConvertToVisioPage(ByVal page As Visio.Page)
End Interface
