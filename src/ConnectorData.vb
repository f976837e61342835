''' <summary>
''' A source connector's kind and the names of the shapes its ends are glued to.
''' </summary>
Public Class ConnectorData
    Public Enum MsoConnectorType
        msoConnectorTypeMixed = -2
        msoConnectorStraight = 1
        msoConnectorElbow = 2
        msoConnectorCurve = 3
    End Enum

    Public Property BeginConnected As Boolean
    Public Property BeginConnectedShapeName As String
    Public Property EndConnected As Boolean
    Public Property EndConnectedShapeName As String
    Public Property Type As MsoConnectorType
End Class
