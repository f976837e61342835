''' <summary>
''' The logs of a conversion in order, with the file and range they came from.
''' </summary>
Public Class ConvertLogs
    Inherits CollectionBase

    Public Default Property Item(ByVal index As Integer) As ConvertLog
        Get
            Return CType(MyBase.List(index), ConvertLog)
        End Get
        Set(ByVal value As ConvertLog)
            MyBase.List(index) = value
        End Set
    End Property

    Public Function Add(ByVal value As ConvertLog) As Integer
        Return MyBase.List.Add(value)
    End Function

    Public Property FileName As String
    Public Property SheetName As String
    ''' <summary>
    ''' Number of shapes converted; set by RangeData.GetConvertLogs.
    ''' </summary>
    Public Property ConvertCount As Integer
End Class
