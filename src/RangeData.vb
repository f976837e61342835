''' <summary>
''' One converted range (sheet, page or slide): its names, page setup and shape data.
''' </summary>
Friend Class RangeData
    Public Property Name As String
    Public Property RangeKindName As String
    ''' <summary>
    ''' 1-based position among the file's ranges; 0 when not found.
    ''' </summary>
    Public Property Index As Integer
    Public Property PageSetupData As IPageSetupData
    ''' <summary>
    ''' Nothing when the user cancelled.
    ''' </summary>
    Public Property AutoShapeDatas As AutoShapeDatas

    ''' <summary>
    ''' All logs in one list: the page setup's first, then each shape's, groups walked depth first.
    ''' Each log gets the data it belongs to; page setup logs get a data named after the range.
    ''' ConvertCount is the number of top-level shapes that got a diagram shape.
    ''' </summary>
    Public Function GetConvertLogs() As ConvertLogs
        Dim logs As New ConvertLogs
        If Me.PageSetupData IsNot Nothing AndAlso Me.PageSetupData.ConvertLogs IsNot Nothing Then
            Dim rangeItem As New AutoShapeData
            rangeItem.Name = Me.Name
            For Each log As ConvertLog In Me.PageSetupData.ConvertLogs
                log.AutoShapeData = rangeItem
                logs.Add(log)
            Next
        End If
        If Me.AutoShapeDatas IsNot Nothing Then
            addLogs(logs, Me.AutoShapeDatas)
            For Each data As AutoShapeData In Me.AutoShapeDatas
                If data.DroppedShape IsNot Nothing Then logs.ConvertCount += 1
            Next
        End If
        Return logs
    End Function

    Private Sub addLogs(ByVal logs As ConvertLogs, ByVal datas As AutoShapeDatas)
        For Each data As AutoShapeData In datas
            For Each log As ConvertLog In data.ConvertLogs
                log.AutoShapeData = data
                logs.Add(log)
            Next
            If data.GroupItems IsNot Nothing Then addLogs(logs, data.GroupItems)
        Next
    End Sub
End Class
