Imports Microsoft.Office.Interop

''' <summary>
''' Wraps the page's conversion-notes text shape. Write and WriteLine always append at the end of
''' the existing text, so successive calls build the notes in order.
''' </summary>
Public Class ConvertInfoShape
    Private mShape As Microsoft.Office.Interop.Visio.Shape
    Public Sub New(ByVal shape As Microsoft.Office.Interop.Visio.Shape)
        Me.mShape = shape
    End Sub
    ''' <summary>
    ''' Reuses the first shape on the page whose ShapeKind user cell holds the marker string, or
    ''' creates a new one. Calling this twice on the same page therefore gives the same shape, not a
    ''' second one.
    ''' </summary>
    Public Sub New(ByVal page As Microsoft.Office.Interop.Visio.Page)
        For Each shp As Microsoft.Office.Interop.Visio.Shape In page.Shapes
            If Visio_GetUserCell(shp, Constants.UserCell.ShapeKind, DataKinds._String) = Constants.ShapeKind.ConvertInfo Then
                Me.mShape = shp
                Return
            End If
        Next

        ' Drawn with zero size, because the Width and Height formulas below then size it from its
        ' text.
        Me.mShape = page.DrawRectangle(0, 0, 0, 0)
        '場所
        Me.mShape.Cells("PinX").ResultIUForce = 0.0#
        ' With the pin at x 0 and y equal to the page height, and the local pin at the shape's
        ' bottom-left, the shape's bottom-left corner sits at the page's top-left corner. The
        ' notes therefore lie just above the page and grow upward as text is added.
        Me.mShape.Cells("PinY").ResultIUForce = page.PageSheet.Cells("PageHeight").ResultIU
        Me.mShape.Cells("LocPinX").ResultIUForce = 0.0#
        Me.mShape.Cells("LocPinY").ResultIUForce = 0.0#
        ' Width follows the text width, and height follows the text height at that width, so the
        ' box always fits the text appended later.
        Me.mShape.Cells("Width").FormulaForceU = "TextWidth(TheText)"
        Me.mShape.Cells("Height").FormulaForceU = "TEXTHEIGHT(TheText,Width)"
        'スタイル設定
        Me.mShape.Style = "Text Only"
        SetDefaultThemeProp(Me.mShape)
        ' THEMEGUARD keeps these formulas from being replaced when a theme is applied to the page.
        Me.mShape.Cells("Char.Color").FormulaForceU = "THEMEGUARD(1)"
        Me.mShape.Cells("LinePattern").FormulaForceU = "THEMEGUARD(0)"
        Me.mShape.Cells("FillPattern").FormulaForceU = "THEMEGUARD(0)"
        If Me.mShape.Application.Version = "15.0" Then
            '文字色が反転しまうため
            Me.mShape.Cells("Char.Color").FormulaForceU = "THEMEGUARD(0)"
        End If
        ' Fixed 8 pt size for all notes text unless a write call passes its own charSize.
        Me.mShape.Cells("Char.Size").FormulaForceU = "8 pt"
        'iconで使用していたシェイプデータ定義を流用
        Call Visio_SetUserCell(Me.mShape, Constants.UserCell.ShapeKind, Constants.ShapeKind.ConvertInfo, DataKinds._String, Nothing)
    End Sub

    Public Property Shape As Microsoft.Office.Interop.Visio.Shape
        Get
            Return Me.mShape
        End Get
        Set(ByVal value As Microsoft.Office.Interop.Visio.Shape)
            Me.mShape = value
        End Set
    End Property

    ''' <summary>
    ''' Writes the text through Write if it is given, then appends a newline at the current end. A
    ''' non-zero charSize is applied to the newline as well, and with text left as Nothing only a
    ''' newline is added.
    ''' </summary>
    Public Sub WriteLine(Optional ByVal text As String = Nothing, Optional ByVal bold As Boolean = False, Optional ByVal italic As Boolean = False, Optional ByVal underline As Boolean = False, Optional ByVal charSize As Short = 0)
        If text IsNot Nothing Then
            Me.Write(text, bold, italic, underline, charSize)
        End If
        Dim newChar As Microsoft.Office.Interop.Visio.Characters = Me.mShape.Characters
        ' Setting Begin and End both to CharCount makes an empty range at the end, so assigning
        ' Text inserts there instead of replacing existing text.
        newChar.Begin = Me.mShape.CharCount
        newChar.End = Me.mShape.CharCount
        newChar.Text = System.Environment.NewLine
        If charSize <> 0 Then
            newChar.CharProps(CType(Visio.VisCellIndices.visCharacterSize, Short)) = charSize
        End If
        newChar = Nothing
    End Sub
    ''' <summary>
    ''' Appends text at the end and sets its style bits on the inserted range: bold 1, italic 2,
    ''' underline 4. For example, bold and underline give 5.
    ''' </summary>
    Public Sub Write(ByVal text As String, Optional ByVal bold As Boolean = False, Optional ByVal italic As Boolean = False, Optional ByVal underline As Boolean = False, Optional ByVal charSize As Short = 0)
        Dim bfLen As Integer = Me.mShape.CharCount
        '文字挿入
        Dim newChar As Microsoft.Office.Interop.Visio.Characters = Me.mShape.Characters
        newChar.Begin = Me.mShape.CharCount
        newChar.End = Me.mShape.CharCount
        newChar.Text = text
        Dim styles As Integer
        If bold Then
            styles += 1
        End If
        If italic Then
            styles += 2
        End If
        If underline Then
            styles += 4
        End If
        ' The style is always written, so with no flags set the value 0 makes the inserted text
        ' plain.
        newChar.CharProps(CType(Visio.VisCellIndices.visCharacterStyle, Short)) = CType(styles, Short)
        ' A charSize of 0 means the size is left as the shape's current setting.
        If charSize <> 0 Then
            newChar.CharProps(CType(Visio.VisCellIndices.visCharacterSize, Short)) = charSize
        End If
        newChar = Nothing

    End Sub
End Class

''' <summary>
''' Serializable description of one stencil: its names, its title and two name lists, MasterNames
''' and MasterNamesU.
''' </summary>
Public Class StencilInfo
    Private mName As String
    Private mFullName As String
    Private mTitle As String
    Private mMasterNames As New System.Collections.Specialized.StringCollection
    Private mMasterNamesU As New System.Collections.Specialized.StringCollection

    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property

    Public Property FullName() As String
        Get
            Return mFullName
        End Get
        Set(ByVal Value As String)
            mFullName = Value
        End Set
    End Property

    Public Property Title() As String
        Get
            Return mTitle
        End Get
        Set(ByVal Value As String)
            mTitle = Value
        End Set
    End Property

    Public Property MasterNames() As System.Collections.Specialized.StringCollection
        Get
            Return mMasterNames
        End Get
        Set(ByVal Value As System.Collections.Specialized.StringCollection)
            mMasterNames = Value
        End Set
    End Property

    Public Property MasterNamesU() As System.Collections.Specialized.StringCollection
        Get
            Return mMasterNamesU
        End Get
        Set(ByVal Value As System.Collections.Specialized.StringCollection)
            mMasterNamesU = Value
        End Set
    End Property
End Class

''' <summary>
''' Typed list of StencilInfo on top of CollectionBase. The whole list is persisted to
''' StencilInfo.xml in the folder returned by GetLocalAppDataFolder.
''' </summary>
Public Class StencilInfoCollection
    Inherits System.Collections.CollectionBase

    Default Public Property Item(ByVal index As Integer) As StencilInfo
        Get
            Return CType(List(index), StencilInfo)
        End Get
        Set(ByVal Value As StencilInfo)
            List(index) = Value
        End Set
    End Property

    Public Function Add(ByVal value As StencilInfo) As Integer
        Return List.Add(value)
    End Function

    Public Function IndexOf(ByVal value As StencilInfo) As Integer
        Return List.IndexOf(value)
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal value As StencilInfo)
        List.Insert(index, value)
    End Sub

    Public Sub Remove(ByVal value As StencilInfo)
        List.Remove(value)
    End Sub

    Public Function Contains(ByVal value As StencilInfo) As Boolean
        Return List.Contains(value)
    End Function

    ''' <summary>
    ''' Creates the folder if it is missing, then overwrites the file. The file name is joined to
    ''' the folder by plain concatenation, so the folder path must end with a separator.
    ''' </summary>
    Public Sub SaveToXmlFile()
        ''保存先のファイル名
        Dim stencilInfoPath As String = GetLocalAppDataFolder()
        If Not System.IO.Directory.Exists(stencilInfoPath) Then
            System.IO.Directory.CreateDirectory(stencilInfoPath)
        End If
        stencilInfoPath = stencilInfoPath & Constants.File.StencilInfo
        ''XmlSerializerオブジェクトを作成
        ''オブジェクトの型を指定する
        Dim extraTypes As System.Type() = {GetType(StencilInfo)}
        ' StencilInfo is registered as an extra known type for the list items.
        Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(StencilInfoCollection), extraTypes)
        ''ファイルを開く
        Dim sw As New System.IO.StreamWriter(stencilInfoPath, False)
        Try
            ''シリアル化し、XMLファイルに保存する
            serializer.Serialize(sw, Me)
            ''ファイルを閉じる
        Finally
            If sw IsNot Nothing Then
                sw.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' If the file is missing, the collection is left unchanged. The entries are cleared only after
    ''' deserializing succeeds, so a malformed file throws and leaves the existing entries in place.
    ''' </summary>
    Public Sub LoadFromXmlFile()
        ''保存先のファイル名
        ''StencilInfo.xmlが更新されている場合はそちらを利用する
        Dim stencilInfoFile As New System.IO.FileInfo(GetLocalAppDataFolder() & Constants.File.StencilInfo)
        If stencilInfoFile.Exists Then
            ''XmlSerializerオブジェクトを作成
            ''オブジェクトの型を指定する
            Dim extraTypes As System.Type() = {GetType(StencilInfo)}
            Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(StencilInfoCollection), extraTypes)
            ''ファイルを開く
            Dim stream As System.IO.FileStream = Nothing
            Dim collection As StencilInfoCollection
            Try
                stream = stencilInfoFile.OpenRead()
                ''XMLファイルから読み込み、逆シリアル化する
                collection = CType(serializer.Deserialize(stream), StencilInfoCollection)
                ''ファイルを閉じる
                Me.InnerList.Clear()
                Me.InnerList.AddRange(collection.InnerList)
            Finally
                If stream IsNot Nothing Then
                    stream.Close()
                End If
            End Try
        End If

    End Sub
End Class

''' <summary>
''' Last-used conversion settings: the mode, the workbook path and the range name. They are
''' persisted to a prefs file in the same folder as the stencil list.
''' </summary>
Public Class UserDefaults
    Private mConvertMode As InfoForConvert.eConvertMode
    Public Property ConvertMode() As InfoForConvert.eConvertMode
        Get
            Return mConvertMode
        End Get
        Set(ByVal Value As InfoForConvert.eConvertMode)
            mConvertMode = Value
        End Set
    End Property

    Private mFullFileName As String
    Public Property FullFileName() As String
        Get
            Return mFullFileName
        End Get
        Set(ByVal Value As String)
            mFullFileName = Value
        End Set
    End Property

    ''ユーザーエクセル範囲名
    Private mRangeName As String
    Public Property RangeName() As String
        Get
            Return mRangeName
        End Get
        Set(ByVal Value As String)
            mRangeName = Value
        End Set
    End Property

    ''' <summary>
    ''' Uses the same folder and separator rule as the stencil list, and overwrites the prefs file
    ''' each time.
    ''' </summary>
    Public Sub SaveToXmlFile()
        Dim xmls As System.Xml.Serialization.XmlSerializer
        Dim auSw As System.IO.StreamWriter = Nothing
        Try
            ''保存先のファイル名
            Dim userDefaultPath As String = GetLocalAppDataFolder()
            If Not System.IO.Directory.Exists(userDefaultPath) Then
                System.IO.Directory.CreateDirectory(userDefaultPath)
            End If
            userDefaultPath = userDefaultPath & Constants.File.UserDefaults
            xmls = New System.Xml.Serialization.XmlSerializer(GetType(UserDefaults))
            auSw = New System.IO.StreamWriter(userDefaultPath, False)
            xmls.Serialize(auSw, Me)
        Finally
            If auSw IsNot Nothing Then
                auSw.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Deserializes into a temporary instance and copies the three properties onto this one,
    ''' because the instance cannot replace itself. A missing file leaves the current values. A new
    ''' property must also be added to this copy, or it will be saved but never restored.
    ''' </summary>
    Public Sub LoadFromXmlFile()
        Dim xmls As System.Xml.Serialization.XmlSerializer
        Dim auStream As System.IO.FileStream = Nothing
        Try
            ''保存先のファイル名
            Dim UserDefaultPath As String = GetLocalAppDataFolder()
            Dim userDefaultFile As New System.IO.FileInfo(UserDefaultPath & Constants.File.UserDefaults)
            If userDefaultFile.Exists Then
                xmls = New System.Xml.Serialization.XmlSerializer(GetType(UserDefaults))
                auStream = userDefaultFile.OpenRead()
                Dim UserDefaults As UserDefaults = CType(xmls.Deserialize(auStream), UserDefaults)
                Me.ConvertMode = UserDefaults.ConvertMode
                Me.FullFileName = UserDefaults.FullFileName
                Me.RangeName = UserDefaults.RangeName
            End If
        Finally
            If auStream IsNot Nothing Then
                auStream.Close()
            End If
        End Try
    End Sub
End Class
