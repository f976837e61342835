''' <summary>
''' What the converter and the range dialog call on the Excel, Word and PowerPoint editors.
''' </summary>
Public Interface IFileEditor
    Function GetAppVersion() As String
    Sub Open(ByVal fullName As String, ByVal noFindToSave As Boolean)
    Sub Dispose()
    Function GetRangeNames() As String()
    Function GetRangeKindName() As String
    Sub CopyNewAutoShape(ByVal autoShapeType As Integer, ByVal width As Double, ByVal height As Double)
    Sub SetAutoShapeSizeRatio(ByVal autoShapeType As Integer, ByVal widthValue As Double, ByVal heightValue As Double)
    Sub CopyShape(ByRef autoShape As Object)
    Sub CopyShapeWithDummyRect(ByRef shape As Object, ByRef shapes As Object, ByVal data As AutoShapeData, ByVal info As InfoForConvert)
    ''' <summary>
    ''' Returns Nothing when the user cancels on the waiting form.
    ''' </summary>
    Function ConvertAutoShapes(ByVal rangeName As String, ByVal waitingForm As WaitingForm, ByVal info As InfoForConvert) As AutoShapeDatas
    Sub CopyText(ByRef objShapes As Object, ByRef shape As Object, ByVal data As AutoShapeData)
    Function GetPageSetupData(ByVal rangeName As String) As IPageSetupData
End Interface
