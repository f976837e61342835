''' <summary>
''' One message of a conversion, with its kind and the shape data it belongs to.
''' </summary>
Public Class ConvertLog
    ''' <summary>
    ''' In the order of the log form's state images: error, warning, information.
    ''' </summary>
    Public Enum LogKings
        _Error = 0
        Warning = 1
        Infomation = 2
    End Enum

    Public Sub New()
    End Sub

    Public Sub New(ByVal message As String, ByVal exception As Exception, ByVal kind As LogKings)
        Me.Message = message
        Me.Exception = exception
        Me.Kind = kind
    End Sub

    Public Property Message As String
    Public Property Exception As Exception
    Public Property Kind As LogKings
    ''' <summary>
    ''' Set by RangeData.GetConvertLogs, or by whoever adds the log to the final list.
    ''' </summary>
    Public Property AutoShapeData As AutoShapeData

    ''' <summary>
    ''' The line written to the saved log: kind, shape name and message separated by tabs, and the
    ''' exception's message after the message when there is one.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim kindText As String = My.Resources.ConvertLog_LogKindInfo
        If Me.Kind = LogKings._Error Then kindText = My.Resources.ConvertLog_LogKindErr
        If Me.Kind = LogKings.Warning Then kindText = My.Resources.ConvertLog_LogKindWarning
        Dim name As String = ""
        If Me.AutoShapeData IsNot Nothing Then name = Me.AutoShapeData.Name
        Dim text As String = kindText & vbTab & name & vbTab & Me.Message
        If Me.Exception IsNot Nothing Then text &= " " & Me.Exception.Message
        Return text
    End Function
End Class
