Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

''' <summary>
''' Strongly typed list of ShapeMapItem entries that round-trips through XmlSerializer with no
''' XML namespace; the entries are read from and written to one file whose name the constructor
''' picks, and GetMapItem searches them.
''' </summary>
<XmlRoot(Namespace:="", IsNullable:=False), XmlType(Namespace:="")>
Public Class ShapeMap
    Inherits CollectionBase

#Region "コレクション メソッド"

    Public Default Property Item(ByVal index As Integer) As ShapeMapItem
        Get
            Return CType(MyBase.List(index), ShapeMapItem)
        End Get

        Set(ByVal value As ShapeMapItem)
            MyBase.List(index) = value
        End Set
    End Property

    ''' <summary>
    ''' Goes through the default CollectionBase validation, which rejects Nothing with
    ''' ArgumentNullException; the return value is the new entry's index.
    ''' </summary>
    Public Function Add(value As ShapeMapItem) As Integer
        Return MyBase.List.Add(value)
    End Function

    ''' <summary>
    ''' Membership is by reference: ShapeMapItem does not override Equals, so an entry with the
    ''' same field values as a listed one is not found.
    ''' </summary>
    Public Function IndexOf(value As ShapeMapItem) As Integer
        Return MyBase.List.IndexOf(value)
    End Function

    Public Sub Insert(index As Integer, value As ShapeMapItem)
        MyBase.List.Insert(index, value)
    End Sub

    ''' <summary>
    ''' CollectionBase throws ArgumentException when the entry is not in the list, so removing
    ''' the same entry twice fails.
    ''' </summary>
    Public Sub Remove(value As ShapeMapItem)
        MyBase.List.Remove(value)
    End Sub

    Public Function Contains(value As ShapeMapItem) As Boolean
        Return MyBase.List.Contains(value)
    End Function

#End Region

    ''' <summary>
    ''' Bare file name with no folder; the save and load methods append it directly to a folder
    ''' path, so that path must already end in a separator.
    ''' </summary>
    Private mXmlFileName As String

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Picks the map file from the Office version, the document kind and the Visio version:
    ''' version 12.0 with a Word document gives ShapeMapW12.0.xml, and version 14.0 with Visio
    ''' 15.0 gives ShapeMap15.0.xml.
    ''' </summary>
    Public Sub New(ByVal version As String, fileKind As ConvertRange.eFileKind, visioVersion As String)
        Select Case version
            Case "11.0"
                mXmlFileName = Constants.File.ShapeMap11
            Case "12.0"
                If fileKind = ConvertRange.eFileKind.word Then
                    mXmlFileName = Constants.File.ShapeMapW12
                Else
                    mXmlFileName = Constants.File.ShapeMap12
                End If
            ' From here on only visioVersion counts: Visio 14.0 shares the version 12.0 file,
            ' and a visioVersion other than 14.0 or 15.0 leaves the file name unset.
            Case "14.0"
                If visioVersion = "14.0" Then
                    mXmlFileName = Constants.File.ShapeMap12
                ElseIf visioVersion = "15.0" Then
                    mXmlFileName = Constants.File.ShapeMap15
                End If
            Case Else
                If visioVersion = "14.0" Then
                    mXmlFileName = Constants.File.ShapeMap12
                ElseIf visioVersion = "15.0" Then
                    mXmlFileName = Constants.File.ShapeMap15
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Straight lines and connectors get fixed entries built here; every other shape is looked
    ''' up in the loaded list, and Nothing comes back when no entry matches, so callers must
    ''' check the result.
    ''' </summary>
    Public Function GetMapItem(ByVal data As AutoShapeData) As ShapeMapItem

        ' A line never consults the loaded list, so editing the XML cannot change which master
        ' a line becomes.
        If data.Type = AutoShapeData.MsoShapeType.msoLine Then
            Return New ShapeMapItem(AutoShapeData.MsoShapeType.msoLine, -2, My.Resources.ShapeMap_Name_Line, _
                                    "CONNEC_M.VSS", My.Resources.ShapeMap_StencilName_Connector, _
                                    My.Resources.ShapeMap_ShapeName_DirectedLine1, "Directed line 1")
        End If

        If data.Connector Then
            ' Only curve connectors keep a curve master; every other connector type falls to
            ' the dynamic connector.
            Select Case data.ConnectorData.Type
                Case ConnectorData.MsoConnectorType.msoConnectorCurve
                    Return New ShapeMapItem(AutoShapeData.MsoShapeType.msoAutoShape, -2, My.Resources.ShapeMap_Name_CurveConnector, _
                                     "CONNEC_M.VSS", My.Resources.ShapeMap_StencilName_Connector, _
                                     My.Resources.ShapeMap_ShapeName_CurveConnect1, "Curve connect 1")
                Case Else
                    Return New ShapeMapItem(AutoShapeData.MsoShapeType.msoAutoShape, -2, My.Resources.ShapeMap_Name_DynamicConnector, _
                                     "CONNEC_M.VSS", My.Resources.ShapeMap_StencilName_Connector, _
                                     My.Resources.ShapeMap_ShapeName_DynamicConnector, "Dynamic connector")
            End Select
        End If

        Dim mapItem As ShapeMapItem

        ' Scans in list order and takes the first entry matching both Type and AutoShapeType,
        ' so when the XML holds duplicate keys the earlier entry wins.
        For Each item As ShapeMapItem In InnerList
            If item.Type = CType(data.Type, Integer) And item.AutoShapeType = data.AutoShapeType Then
                mapItem = item
                Exit For
            End If
        Next

        Return mapItem
    End Function

    ''' <summary>
    ''' Overwrites the map file in the local application data folder, creating the folder first;
    ''' an error reaches the caller after the writer is closed.
    ''' </summary>
    Public Sub SaveToXmlFile()
        Dim sw As StreamWriter = Nothing
        Try
            Dim fn As String = _Shared.GetLocalAppDataFolder()

            If Not Directory.Exists(fn) Then Directory.CreateDirectory(fn)
            fn &= mXmlFileName
            Dim itemType() As Type = {GetType(ShapeMapItem)}
            Dim x As New XmlSerializer(GetType(ShapeMap), itemType)
            sw = New StreamWriter(fn, False)
            x.Serialize(sw, Me)
            Exit Sub
        Finally
            If sw IsNot Nothing Then
                sw.Close()
            End If
        End Try
    End Sub

    Public Sub LoadFromXmlFile()
        LoadFromXmlFile(_Shared.GetLocalAppDataFolder())
    End Sub

    ''' <summary>
    ''' When the file does not exist in dirName, the copy kept beside the DLL is copied there
    ''' first, so the first load seeds the folder and later loads read that copy.
    ''' </summary>
    Public Sub LoadFromXmlFile(dirName As String)
        Dim fs As FileStream = Nothing

        Try
            Dim fn As String = dirName & mXmlFileName
            Dim fi As New FileInfo(fn)

            If Not fi.Exists Then
                Dim dllFolder As String = _Shared.GetDLLPath("") & "\"
                ' File.Copy throws if the DLL folder has no such file, and the current entries
                ' stay as they were.
                If Not Directory.Exists(dirName) Then Directory.CreateDirectory(dirName)
                System.IO.File.Copy(dllFolder & mXmlFileName, fn)
                ' FileInfo caches whether the file exists, so a fresh instance is needed to
                ' see the copy just made.
                fi = New FileInfo(fn)
            End If

            If fi.Exists Then
                Dim itemType() As Type = {GetType(ShapeMapItem)}

                Dim x As New XmlSerializer(GetType(ShapeMap), itemType)

                fs = fi.OpenRead()

                ' The file is parsed into a separate instance and only then copied in, so a
                ' parse error leaves the current entries untouched and this instance keeps its
                ' own file name.
                Dim sm As ShapeMap = CType(x.Deserialize(fs), ShapeMap)
                InnerList.Clear()
                InnerList.AddRange(sm.InnerList)
                Exit Sub
            End If
        Finally
            If fs IsNot Nothing Then fs.Close()
        End Try
    End Sub

End Class

''' <summary>
''' One row of the map file: Type and AutoShapeType are XML attributes that together form the
''' lookup key, Name is an attribute, and the stencil and shape names are child elements.
''' </summary>
Public Class ShapeMapItem
    Private mType As Integer
    Private mAutoShapeType As Integer
    Private mName As String
    Private mStencilFileName As String
    Private mStencilTitle As String
    Private mShapeName As String
    Private mShapeNameU As String

    ''' <summary>
    ''' Parameterless constructor that XmlSerializer uses when reading entries.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(type As Integer, autoShapeType As Integer, ByVal name As String, stencilFileName As String, _
                   stencilTitle As String, shapeName As String, shapeNameU As String)
        mType = type
        mAutoShapeType = autoShapeType
        mName = name
        mStencilFileName = stencilFileName
        mStencilTitle = stencilTitle
        mShapeName = shapeName
        mShapeNameU = shapeNameU
    End Sub

    <XmlAttribute("Type")> _
    Public Property Type() As Integer
        Get
            Return mType
        End Get
        Set(ByVal value As Integer)
            mType = value
        End Set
    End Property

    <XmlAttribute("AutoShapeType")> _
    Public Property AutoShapeType() As Integer
        Get
            Return mAutoShapeType
        End Get
        Set(ByVal value As Integer)
            mAutoShapeType = value
        End Set
    End Property

    <XmlAttribute("Name")> _
    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal value As String)
            mName = value
        End Set
    End Property

    <XmlElement("StencilFileName")> _
    Public Property StencilFileName() As String
        Get
            Return mStencilFileName
        End Get
        Set(ByVal value As String)
            mStencilFileName = value
        End Set
    End Property

    <XmlElement("StencilTitle")> _
    Public Property StencilTitle() As String
        Get
            Return mStencilTitle
        End Get
        Set(ByVal value As String)
            mStencilTitle = value
        End Set
    End Property

    <XmlElement("ShapeName")> _
    Public Property ShapeName() As String
        Get
            Return mShapeName
        End Get
        Set(ByVal value As String)
            mShapeName = value
        End Set
    End Property

    <XmlElement("ShapeNameU")> _
    Public Property ShapeNameU() As String
        Get
            Return mShapeNameU
        End Get
        Set(ByVal value As String)
            mShapeNameU = value
        End Set
    End Property

End Class
