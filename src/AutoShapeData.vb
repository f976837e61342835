Option Strict Off
Option Explicit On

Imports Microsoft.Office.Interop

''' <summary>
''' Holds one source drawing shape's geometry, style, text and connector facts, and turns it into a
''' diagram shape on a page. convertProc picks a mode through decideToShapeOrImage: drop a stencil
''' master found through the shape map, paste a copied picture, or draw a labelled empty rectangle.
''' shapeDrop then creates the shape, and setShapeTransform, setLineAndFill and setShapeText copy
''' position, styling and text onto it, recursing into GroupItems with the new shape as their
''' container. DroppedShape records each created shape, and once every shape exists,
''' ConnectVisioShapes walks the same tree and glues connector ends to targets looked up by name.
''' The conversion steps catch their own exceptions, write them to ConvertLogs and carry on, so a
''' partly converted shape still appears.
''' </summary>
Public Class AutoShapeData
	''' <summary>
	''' Written as the label of the placeholder rectangle that convertProc draws when no shape could
	''' be made.
	''' </summary>
	Private mName As String
	''' <summary>
	''' Source shape kind; decideToShapeOrImage, shapeDrop, isCallout and isPasteSpecial all branch
	''' on it.
	''' </summary>
	Private mType As MsoShapeType
	''' <summary>
	''' Source auto-shape subtype. The value -2 on an msoAutoShape that is not a connector forces
	''' the picture fallback, and values 105 to 108 count as callouts.
	''' </summary>
	Private mAutoShapeType As Integer
	''' <summary>
	''' Created empty so loops over children never meet Nothing; convertProc empties it once a group
	''' is pasted as one picture or marked NoConvert.
	''' </summary>
	Private mGroupItems As AutoShapeDatas = New AutoShapeDatas
	''' <summary>
	''' PinX and PinY are in points and mark the left and top edge, not a centre. setShapeTransform
	''' adds half of Width and Height to get the centre, and Y grows downward until it is flipped
	''' against the page height.
	''' </summary>
	Private mPinX As Double
	Private mPinY As Double
	''' <summary>
	''' Width and Height are in points; dividing by 72 gives the inches the diagram cells use.
	''' </summary>
	Private mWidth As Double
	Private mHeight As Double
	''' <summary>
	''' Rotation in degrees. setShapeTransform applies it negated to the diagram Angle, while
	''' getVertices rotates by it unchanged in the source's Y-down space.
	''' </summary>
	Private mRotation As Single
	''' <summary>
	''' Flips only matter for lines and connectors, where they swap which corner of the source box
	''' is the begin point.
	''' </summary>
	Private mHorizontalFlip As Boolean
	Private mVerticalFlip As Boolean
	Private mLineData As LineData
	Private mFillData As FillData
	Private mTextData As TextData
    ''' <summary>
    ''' Connectors are always made as shapes, placed by their end points and glued by
    ''' ConnectVisioShapes.
    ''' </summary>
    Private mConnector As Boolean
    Private mConnectorData As ConnectorData
	''' <summary>
	''' Set by convertProc to whatever was created for this data. Children drop into it and convert
	''' their coordinates through it, and connectProc glues connector ends to it.
	''' </summary>
	Private mDroppedShape As Visio.Shape
	Private mPlaceHolderData As PlaceHolderData
	Private mAdjustmentsData As AdjustmentsData
	''' <summary>
	''' Handle positions as fractions of Width and Height: 0 to 1 lies inside the box, other values
	''' lie outside it. Used for the callout box and for the bounds.
	''' </summary>
	Private mCalloutControlHandles As CalloutControlHandles
	''' <summary>
	''' Divisors that scale a pasted picture's size back to the source size in the ToImage and
	''' CopyCallout branches; the division relies on them being non-zero.
	''' </summary>
	Private mWidthRatio As Double
	Private mHeightRatio As Double
	''' <summary>
	''' Per-shape log; each step adds its errors and warnings here instead of throwing.
	''' </summary>
	Private mConvertLogs As ConvertLogs = New ConvertLogs
	''' <summary>
	''' When True, convertProc returns Nothing at once and creates neither a shape nor a
	''' placeholder.
	''' </summary>
	Private mErrBeforeGetData As Boolean
	Private mHaveCalloutRotationInGroup As Boolean
	''' <summary>
	''' When True, convertProc forces NoConvert, logs an error and drops all children.
	''' </summary>
	Private mNoConvert As Boolean
	
	
    ''' <summary>
    ''' Type is compared against these values. Any kind not named in decideToShapeOrImage's cases
    ''' ends up as NoConvert with an error.
    ''' </summary>
    Public Enum MsoShapeType
        msoAutoShape = 1
        msoCallout = 2
        msoFreeform = 5
        msoGroup = 6
        msoLine = 9
        msoTextBox = 17
        msoCanvas = 20
        msoPlaceFolder = 14
        msoChart = 3
        msoPicture = 13
        msoDiagram = 21
        msoTable = 19
        msoSmartArt = 24
        msoTextEffect = 15
        msoFormControl = 8
        msoEmbeddedOLEObject = 7
        msoComment = 4
        msoInk = 22
        msoInkComment = 23
        msoLinkedOLEObject = 10
        msoLinkedPicture = 11
        msoMedia = 16
        msoOLEControlObject = 12
        msoScriptAnchor = 18
        msoShapeTypeMixed = -2
	End Enum
	
	Public Property Name() As String
		Get
			Return mName
		End Get
		Set(ByVal Value As String)
			mName = Value
		End Set
    End Property

	Public Property Type() As MsoShapeType
		Get
			Return mType
		End Get
		Set(ByVal Value As MsoShapeType)
			mType = Value
		End Set
    End Property
    Public Property AutoShapeType() As Integer
        Get
            Return mAutoShapeType
        End Get
        Set(ByVal Value As Integer)
            mAutoShapeType = Value
        End Set
    End Property
    Public Property Connector() As Boolean
        Get
            Return mConnector
        End Get
        Set(ByVal Value As Boolean)
            mConnector = Value
        End Set
    End Property
    Public Property PinX() As Double
        Get
            Return mPinX
        End Get
        Set(ByVal Value As Double)
            mPinX = Value
        End Set
    End Property

	Public Property PinY() As Double
		Get
			Return mPinY
		End Get
		Set(ByVal Value As Double)
			mPinY = Value
		End Set
    End Property

	Public Property Width() As Double
		Get
			Return mWidth
		End Get
		Set(ByVal Value As Double)
			mWidth = Value
		End Set
    End Property

	Public Property Height() As Double
		Get
			Return mHeight
		End Get
		Set(ByVal Value As Double)
			mHeight = Value
		End Set
    End Property

	Public Property Rotation() As Single
		Get
			Return mRotation
		End Get
		Set(ByVal Value As Single)
			mRotation = Value
		End Set
    End Property
    Public Property GroupItems() As AutoShapeDatas
        Get
            Return mGroupItems
        End Get
        Set(ByVal Value As AutoShapeDatas)
            mGroupItems = Value
        End Set
    End Property
    Public Property TextData() As TextData
        Get
            Return mTextData
        End Get
        Set(ByVal Value As TextData)
            mTextData = Value
        End Set
    End Property
    Public Property LineData() As LineData
        Get
            Return mLineData
        End Get
        Set(ByVal Value As LineData)
            mLineData = Value
        End Set
    End Property
    Public Property FillData() As FillData
        Get
            Return mFillData
        End Get
        Set(ByVal Value As FillData)
            mFillData = Value
        End Set
    End Property
    Public Property ConnectorData() As ConnectorData
        Get
            Return mConnectorData
        End Get
        Set(ByVal Value As ConnectorData)
            mConnectorData = Value
        End Set
    End Property
    Public Property HorizontalFlip() As Boolean
        Get
            Return mHorizontalFlip
        End Get
        Set(ByVal Value As Boolean)
            mHorizontalFlip = Value
        End Set
    End Property
    Public Property VerticalFlip() As Boolean
        Get
            Return mVerticalFlip
        End Get
        Set(ByVal Value As Boolean)
            mVerticalFlip = Value
        End Set
    End Property
    Public Property DroppedShape() As Visio.Shape
        Get
            Return mDroppedShape
        End Get
        Set(ByVal Value As Visio.Shape)
            mDroppedShape = Value
        End Set
    End Property
    Public Property ConvertLogs() As ConvertLogs
        Get
            Return mConvertLogs
        End Get
        Set(ByVal Value As ConvertLogs)
            mConvertLogs = Value
        End Set
    End Property
    Public Property PlaceHolderData() As PlaceHolderData
        Get
            Return mPlaceHolderData
        End Get
        Set(ByVal Value As PlaceHolderData)
            mPlaceHolderData = Value
        End Set
    End Property
    Public Property AdjustmentsData() As AdjustmentsData
        Get
            Return mAdjustmentsData
        End Get
        Set(ByVal Value As AdjustmentsData)
            mAdjustmentsData = Value
        End Set
    End Property
    Public Property CalloutControlHandles() As CalloutControlHandles
        Get
            Return mCalloutControlHandles
        End Get
        Set(ByVal Value As CalloutControlHandles)
            mCalloutControlHandles = Value
        End Set
    End Property
    Public Property WidthRatio() As Double
        Get
            Return mWidthRatio
        End Get
        Set(ByVal Value As Double)
            mWidthRatio = Value
        End Set
    End Property
    Public Property HeightRatio() As Double
        Get
            Return mHeightRatio
        End Get
        Set(ByVal Value As Double)
            mHeightRatio = Value
        End Set
    End Property
    Public Property ErrBeforeGetData() As Boolean
        Get
            Return mErrBeforeGetData
        End Get
        Set(ByVal Value As Boolean)
            mErrBeforeGetData = Value
        End Set
    End Property
    Public Property NoConvert() As Boolean
        Get
            Return mNoConvert
        End Get
        Set(ByVal Value As Boolean)
            mNoConvert = Value
        End Set
    End Property

    ''' <summary>
    ''' Chooses how this shape is carried over. Worked case: a group in ToShape mode whose children
    ''' are a mapped rectangle and a freeform returns ToImage. The freeform yields ToImage, and one
    ''' non-ToShape child turns the whole group into a picture. Children are asked recursively, so
    ''' their mapping warnings land in their own logs.
    ''' </summary>
    Private Function decideToShapeOrImage(ByVal info As InfoForConvert) As InfoForConvert.eConvertMode

        Select Case Me.Type

            ' Groups and canvases become one picture if the caller asked for images, if the Word
            ' version string is "11.0", or if any child can't be a shape. Otherwise they become an
            ' empty group that the children drop into.
            Case MsoShapeType.msoCanvas, MsoShapeType.msoGroup
                Dim mode As InfoForConvert.eConvertMode

                ' Starts as ToShape; any one of the reasons below switches the whole group to a
                ' picture.
                mode = InfoForConvert.eConvertMode.ToShape

                If info.ConvertMode = InfoForConvert.eConvertMode.ToImage Then
                    mode = InfoForConvert.eConvertMode.ToImage
                ElseIf info.FileKind = ConvertRange.eFileKind.word AndAlso GetAppVersion(ConvertRange.eFileKind.word) = "11.0" Then
                    mode = InfoForConvert.eConvertMode.ToImage
                Else
                    Dim childData As AutoShapeData
                    ' Stops at the first child that is not ToShape, so later children are not
                    ' asked and log no mapping warnings.
                    For Each childData In GroupItems
                        Dim tmpMode As InfoForConvert.eConvertMode
                        tmpMode = childData.decideToShapeOrImage(info)
                        If tmpMode <> InfoForConvert.eConvertMode.ToShape Then
                            mode = InfoForConvert.eConvertMode.ToImage
                            Exit For
                        End If
                    Next
                End If

                If mode = InfoForConvert.eConvertMode.ToImage Then
                End If

                Return mode

            Case MsoShapeType.msoAutoShape, MsoShapeType.msoLine, MsoShapeType.msoTextBox

                ' modeIfVisio is the fallback when no shape is possible. Callouts are copied with
                ' their handle extent kept (CopyCallout), and everything else becomes a picture.
                Dim modeIfVisio As InfoForConvert.eConvertMode

                modeIfVisio = InfoForConvert.eConvertMode.ToImage
                If Me.isCallout Then
                    modeIfVisio = InfoForConvert.eConvertMode.CopyCallout
                End If

                ' Lines and connectors are always ToShape, even in image mode, so they can be
                ' positioned by their end points and, for connectors, glued later.
                If Me.Type = MsoShapeType.msoLine Or Me.Connector Then
                    Return InfoForConvert.eConvertMode.ToShape
                ElseIf info.ConvertMode = InfoForConvert.eConvertMode.ToImage Then

                    Return modeIfVisio
                ElseIf Me.Type = MsoShapeType.msoAutoShape And Me.AutoShapeType = -2 And Not Connector Then
                    Return modeIfVisio
                ElseIf Not checkMappingInfo(info.ShapeMap) Then
                    Return modeIfVisio
                Else
                    Return InfoForConvert.eConvertMode.ToShape
                End If

            Case MsoShapeType.msoCallout
                ' Callout types never fall back to a plain picture; without a usable mapping they
                ' use CopyCallout.
                If info.ConvertMode = InfoForConvert.eConvertMode.ToImage Then
                    Return InfoForConvert.eConvertMode.CopyCallout
                ElseIf Not checkMappingInfo(info.ShapeMap) Then
                    Return InfoForConvert.eConvertMode.CopyCallout
                Else
                    Return InfoForConvert.eConvertMode.ToShape
                End If

            Case MsoShapeType.msoPlaceFolder

                ' On version string "11.0", a placeholder with AutoShapeType -2 is classified by
                ' its placeholder type. Object placeholders without a diagram, and bitmap or media
                ' placeholders, are copied as pictures, and all others become images. A
                ' placeholder with any other AutoShapeType goes on to the mapping check below.
                If GetAppVersion(info.FileKind) = "11.0" Then
                    If Me.AutoShapeType = -2 Then

                        If Me.PlaceHolderData.Type = FlowchartConverter.PlaceHolderData.PpPlaceholderType.ppPlaceholderObject AndAlso Not Me.PlaceHolderData.HasDiagram Then
                            Return InfoForConvert.eConvertMode.CopyPicture
                        ElseIf Me.PlaceHolderData.Type = FlowchartConverter.PlaceHolderData.PpPlaceholderType.ppPlaceholderBitmap OrElse Me.PlaceHolderData.Type = FlowchartConverter.PlaceHolderData.PpPlaceholderType.ppPlaceholderMediaClip Then
                            Return InfoForConvert.eConvertMode.CopyPicture
                        Else
                            If info.ConvertMode = InfoForConvert.eConvertMode.ToShape Then

                            End If
                            Return InfoForConvert.eConvertMode.ToImage
                        End If
                    End If
                Else
                    ' Otherwise the contained shape decides. A picture is copied, another
                    ' non-autoshape becomes an image when shapes were asked for, and an autoshape
                    ' goes on to the mapping check. In image mode a non-picture also reaches the
                    ' check below and returns ToImage there.
                    If Me.PlaceHolderData.ContainedType <> MsoShapeType.msoAutoShape Then
                        If Me.PlaceHolderData.ContainedType = MsoShapeType.msoPicture Then
                            Return InfoForConvert.eConvertMode.CopyPicture
                        ElseIf info.ConvertMode = InfoForConvert.eConvertMode.ToShape Then
                            Return InfoForConvert.eConvertMode.ToImage
                        End If
                    End If
                End If


                ' Placeholders reaching this point fall back to ToImage, never CopyCallout.
                If info.ConvertMode = InfoForConvert.eConvertMode.ToImage Then
                    Return InfoForConvert.eConvertMode.ToImage
                ElseIf Not checkMappingInfo(info.ShapeMap) Then
                    Return InfoForConvert.eConvertMode.ToImage
                Else
                    Return InfoForConvert.eConvertMode.ToShape
                End If

            ' These kinds have no master counterpart and are rendered as pictures of themselves.
            Case MsoShapeType.msoFreeform, MsoShapeType.msoTextEffect, MsoShapeType.msoTable, MsoShapeType.msoDiagram
                Return InfoForConvert.eConvertMode.ToImage

            ' These kinds already hold a picture or an embedded object and are copied as they are.
            Case MsoShapeType.msoChart, MsoShapeType.msoEmbeddedOLEObject, MsoShapeType.msoPicture, MsoShapeType.msoSmartArt
                Return InfoForConvert.eConvertMode.CopyPicture
            ' Every other kind (comments, ink, media, OLE controls, mixed and so on) is logged as
            ' an error and skipped.
            Case Else
                Dim convertLog As ConvertLog
                convertLog = New ConvertLog
                convertLog.Kind = ConvertLog.LogKings._Error
                convertLog.Message = My.Resources.AutoShapeData_decideToShapeOrImage_ErrNotConvertShape
                ' Logged on this instance; NoConvert later makes convertProc draw a labelled
                ' placeholder.
                Me.ConvertLogs.Add(convertLog)
                Return InfoForConvert.eConvertMode.NoConvert
        End Select

    End Function
    ''' <summary>
    ''' Returns True if a direct child is a callout or has a rotation that differs from this
    ''' group's. If the loop reaches a nested group before any match, that group's answer is
    ''' returned at once and later siblings are not checked.
    ''' </summary>
    Private Function checkCalloutRotationInGroup() As Boolean
        Dim child As AutoShapeData
        For Each child In GroupItems
            If child.isCallout OrElse Rotation <> child.Rotation Then
                Return True
            ElseIf child.Type = MsoShapeType.msoGroup Then
                Return child.checkCalloutRotationInGroup()
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Callouts are msoCallout shapes, or auto-shapes whose AutoShapeType lies between 105 and 108
    ''' inclusive.
    ''' </summary>
    Private Function isCallout() As Boolean
        If Me.Type = MsoShapeType.msoAutoShape Then
            If Me.AutoShapeType >= 105 AndAlso Me.AutoShapeType <= 108 Then
                Return True
            End If
        ElseIf Me.Type = MsoShapeType.msoCallout Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns True only when the shape map has an entry for this shape with a non-empty stencil
    ''' file name. A missing entry logs a warning. An entry with an empty file name returns False
    ''' silently, which sends the shape to its picture fallback without a message.
    ''' </summary>
    Private Function checkMappingInfo(ByVal shapeMap As ShapeMap) As Boolean
        Dim mapData As ShapeMapItem
        mapData = shapeMap.GetMapItem(Me)
        If mapData Is Nothing Then
            Dim convertLog As ConvertLog
            convertLog = New ConvertLog
            convertLog.Kind = ConvertLog.LogKings.Warning
            convertLog.Message = My.Resources.AutoShapeData_decideToShapeOrImage_ErrNoMappingInfo
            Me.ConvertLogs.Add(convertLog)
            Return False
        ElseIf mapData.StencilFileName = "" Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Converts data, and for ToShape groups its children, and returns the created diagram shape.
    ''' It returns Nothing when ErrBeforeGetData is set or when an exception escaped before any
    ''' shape was made. objShape and objShapes identify the source object for copy and paste, and
    ''' children are called with objShape Nothing. The mode comes from decideToShapeOrImage on the
    ''' instance this method runs on, and the NoConvert and image branches clear that instance's
    ''' GroupItems.
    ''' </summary>
    Public Function convertProc(ByVal data As AutoShapeData, ByVal parentData As AutoShapeData, ByVal info As InfoForConvert, ByRef objShape As Object, ByRef objShapes As Object) As Visio.Shape
        Dim shape As Visio.Shape
        shape = Nothing

        Try
            ' Set when reading the source shape failed earlier; nothing at all is created in that
            ' case.
            If data.ErrBeforeGetData Then
                Return Nothing
            End If
            Dim mode As InfoForConvert.eConvertMode = decideToShapeOrImage(info)

            ' Outside Word sources, auto-shapes, callouts, freeforms and groups that would be
            ' pasted use ToImage2 instead. ToImage2 copies them through
            ' FileEditor.CopyShapeWithDummyRect and sizes the result straight from Width and
            ' Height.
            Select Case mode
                Case InfoForConvert.eConvertMode.ToImage, InfoForConvert.eConvertMode.CopyCallout
                    If info.FileKind <> ConvertRange.eFileKind.word Then
                        Select Case data.Type
                            Case MsoShapeType.msoAutoShape, MsoShapeType.msoCallout, MsoShapeType.msoFreeform, MsoShapeType.msoGroup
                                mode = InfoForConvert.eConvertMode.ToImage2
                        End Select
                    End If
            End Select
            ' NoConvert overrides any chosen mode, and clearing the children keeps them out of
            ' every later loop over GroupItems, including gluing.
            If data.NoConvert And Not mode = InfoForConvert.eConvertMode.NoConvert Then
                mode = InfoForConvert.eConvertMode.NoConvert
                Dim convertLog As ConvertLog
                convertLog = New ConvertLog
                convertLog.Kind = ConvertLog.LogKings._Error
                convertLog.Message = My.Resources.AutoShapeData_decideToShapeOrImage_ErrNotConvertShape
                Me.ConvertLogs.Add(convertLog)
                Me.GroupItems.DisposeClipboardControl()
                Me.GroupItems.Clear()
            End If
            ' shapeDrop only creates the shape; placement and styling follow below, chosen by
            ' mode.
            shape = shapeDrop(data, parentData, info, objShape, objShapes, mode)

            ' When nothing could be created (no mapping, a failed drop or copy, or NoConvert), a
            ' zero-size rectangle is drawn in the same container. It is placed and sized like a
            ' shape, then labelled with the source name in 10 pt so the gap is visible. The mode
            ' becomes NoConvert so the steps below leave it alone.
            If shape Is Nothing Then
                If parentData Is Nothing Then
                    shape = info.Page.DrawRectangle(0, 0, 0, 0)
                Else
                    shape = parentData.DroppedShape.DrawRectangle(0, 0, 0, 0)
                End If
                ' Placed through the ToShape branch, which sizes the rectangle to the source box
                ' or, for a line or connector, sets its end points.
                setShapeTransform(shape, data, parentData, info.Page, info.PageInfo, InfoForConvert.eConvertMode.ToShape, info)
                shape.Text = data.Name
                shape.Cells("Char.Size").FormulaForceU = "10 pt"
                mode = InfoForConvert.eConvertMode.NoConvert
            End If


            ' Recorded before the mode steps so that children dropped below can use it as their
            ' container, and connectProc can glue to it.
            data.DroppedShape = shape
            Select Case mode
                ' The order matters: geometry first, then line and fill while the new shape holds
                ' only its master's own sub-shapes, then text, and only then children. In this
                ' order setLineAndFill's recursion never restyles converted children.
                Case InfoForConvert.eConvertMode.ToShape
                    setShapeTransform(shape, data, parentData, info.Page, info.PageInfo, InfoForConvert.eConvertMode.ToShape, info)
                    setLineAndFill(shape, data, False)
                    setShapeText(shape, data, info, objShape, objShapes, parentData)
                    Dim childData As AutoShapeData
                    For Each childData In data.GroupItems
                        ' Each child is placed in this shape's coordinate frame; the result is not
                        ' kept here because the child records it in its own DroppedShape.
                        convertProc(childData, data, info, Nothing, objShapes)
                    Next

                ' No further work is needed: a NoConvert placeholder was already positioned when
                ' it was drawn.
                Case InfoForConvert.eConvertMode.AllCopy, InfoForConvert.eConvertMode.NoConvert

                ' A pasted picture stands for the whole group, so the children are dropped and
                ' will be neither converted nor glued.
                Case InfoForConvert.eConvertMode.ToImage, InfoForConvert.eConvertMode.ToImage2
                    ' The image branches centre the picture with page coordinates directly,
                    ' without going through a parent shape.
                    setShapeTransform(shape, data, parentData, info.Page, info.PageInfo, mode, info)
                    Me.GroupItems.DisposeClipboardControl()
                    Me.GroupItems.Clear()


                Case InfoForConvert.eConvertMode.CopyPicture
                    setShapeTransform(shape, data, parentData, info.Page, info.PageInfo, InfoForConvert.eConvertMode.CopyPicture, info)


                Case InfoForConvert.eConvertMode.CopyCallout
                    setShapeTransform(shape, data, parentData, info.Page, info.PageInfo, InfoForConvert.eConvertMode.CopyCallout, info)

            End Select

        Catch ex As Exception
            ' Any exception ends this shape's conversion. The shape made so far, possibly Nothing,
            ' is still returned, and children not yet reached are skipped.
            Dim convertLog As ConvertLog
            convertLog = New ConvertLog
            convertLog.Message = My.Resources.AutoShapeData_convertProc_ErrCommon & ex.Message
            convertLog.Exception = ex
            convertLog.Kind = ConvertLog.LogKings._Error
            data.ConvertLogs.Add(convertLog)
        End Try

        Return shape
    End Function
    ''' <summary>
    ''' Creates the raw diagram shape for a mode without positioning it. It returns Nothing when the
    ''' mode or kind has no way to produce one, which makes convertProc draw its placeholder.
    ''' Top-level shapes go on info.Page, and nested ones go inside the parent's DroppedShape.
    ''' </summary>
    Private Function shapeDrop(ByVal data As AutoShapeData, ByVal parentData As AutoShapeData, ByVal info As InfoForConvert, ByRef objShape As Object, ByRef objShapes As Object, ByVal convertMode As InfoForConvert.eConvertMode) As Visio.Shape
        Dim document As Visio.Document
        document = Nothing
        Dim pageMaster As Visio.Master
        pageMaster = Nothing
        Dim masterShape As Visio.Shape
        masterShape = Nothing

        Select Case convertMode
            Case InfoForConvert.eConvertMode.ToShape
                Select Case data.Type
                    Case MsoShapeType.msoGroup, MsoShapeType.msoCanvas
                        ' Drawing a zero-size rectangle, grouping it and deleting the rectangle
                        ' leaves an empty group shape that the children can be dropped into.
                        If parentData Is Nothing Then
                            masterShape = info.Page.DrawRectangle(0, 0, 0, 0)
                        Else
                            masterShape = parentData.DroppedShape.DrawRectangle(0, 0, 0, 0)
                        End If
                        ' Group() returns the new group shape, whose only member is the rectangle
                        ' at index 1.
                        masterShape = masterShape.Group()
                        masterShape.Shapes(1).Delete()

                    Case MsoShapeType.msoAutoShape, MsoShapeType.msoCallout, MsoShapeType.msoFreeform, MsoShapeType.msoLine, MsoShapeType.msoPlaceFolder, MsoShapeType.msoTextBox

                        ' These two cases have no master; returning Nothing makes convertProc draw
                        ' a labelled placeholder.
                        If data.Type = MsoShapeType.msoAutoShape And data.AutoShapeType = -2 And Not data.Connector Then
                            Return Nothing
                        End If

                        If data.Type = MsoShapeType.msoFreeform Then
                            Return Nothing
                        End If

                        Dim mapData As ShapeMapItem
                        mapData = info.ShapeMap.GetMapItem(data)
                        If mapData Is Nothing Then
                            Return Nothing
                        Else
                            ' info.Stencils caches open stencil documents by file name, so each is
                            ' opened once per run. On a miss the stencil is opened hidden, as a
                            ' copy, and stored.
                            Try
                                document = info.Stencils(mapData.StencilFileName)
                                If document Is Nothing Then
                                    document = info.Page.Application.Documents.OpenEx(mapData.StencilFileName, Visio.VisOpenSaveArgs.visOpenCopy + Visio.VisOpenSaveArgs.visOpenHidden)
                                    info.Stencils.Add(mapData.StencilFileName, document)
                                End If
                            Catch ex As Exception
                                Dim convertLog As ConvertLog
                                convertLog = New ConvertLog
                                convertLog.Message = String.Format(My.Resources.AutoShapeData_shapeDrop_ErrFailOpenStencil, mapData.StencilTitle)
                                convertLog.Exception = ex
                                convertLog.Kind = ConvertLog.LogKings._Error
                                data.ConvertLogs.Add(convertLog)
                                Return Nothing
                            End Try

                            Try
                                ' Masters are looked up by their universal name, which does not
                                ' change with the stencil's display language.
                                pageMaster = document.Masters.ItemU(mapData.ShapeNameU)
                            Catch ex As Exception
                                Dim convertLog As ConvertLog
                                convertLog = New ConvertLog
                                convertLog.Message = String.Format(My.Resources.AutoShapeData_shapeDrop_ErrNotFoundMasterShape, mapData.StencilTitle, mapData.ShapeName)
                                convertLog.Exception = ex
                                convertLog.Kind = ConvertLog.LogKings._Error
                                data.ConvertLogs.Add(convertLog)
                                Return Nothing
                            End Try

                            Try
                                ' Dropped at 0,0; setShapeTransform moves and sizes the shape
                                ' afterwards.
                                If parentData Is Nothing Then
                                    masterShape = info.Page.Drop(pageMaster, 0, 0)
                                Else
                                    ' Dropping onto the parent's DroppedShape puts the master
                                    ' inside that group.
                                    masterShape = parentData.DroppedShape.Drop(pageMaster, 0, 0)
                                End If
                            Catch ex As Exception
                                Dim convertLog As ConvertLog
                                convertLog = New ConvertLog
                                convertLog.Message = My.Resources.AutoShapeData_shapeDrop_ErrDrop
                                convertLog.Exception = ex
                                convertLog.Kind = ConvertLog.LogKings._Error
                                data.ConvertLogs.Add(convertLog)
                                Return Nothing
                            End Try

                        End If

                    Case Else
                        Return Nothing
                End Select
            Case InfoForConvert.eConvertMode.ToImage, InfoForConvert.eConvertMode.ToImage2, InfoForConvert.eConvertMode.CopyPicture, InfoForConvert.eConvertMode.CopyCallout
                Try
                    ' ToImage2 copies through the dummy-rectangle helper, and the other image
                    ' modes copy the source object as it is.
                    If convertMode = InfoForConvert.eConvertMode.ToImage2 Then
                        info.FileEditor.CopyShapeWithDummyRect(objShape, objShapes, data, info)
                    Else
                        info.FileEditor.CopyShape(objShape)
                    End If
                    ' isPasteSpecial chooses between info.PasteSpecial and info.Paste based on the
                    ' source app version and shape kind.
                    If isPasteSpecial(info) = True Then
                        info.PasteSpecial()
                    Else
                        info.Paste()

                    End If
                    ' The pasted shape is taken to be the last one in the page's 1-based Shapes
                    ' collection.
                    masterShape = info.Page.Shapes.Item(info.Page.Shapes.Count)
                Catch ex As Exception
                    ' A failed copy or paste is logged and Nothing is returned, so the placeholder
                    ' is drawn instead.
                    Dim convertLog As ConvertLog
                    convertLog = New ConvertLog
                    convertLog.Kind = ConvertLog.LogKings._Error
                    convertLog.Message = My.Resources.AutoShapeData_shapeDrop_ErrCopy & ex.Message
                    data.ConvertLogs.Add(convertLog)
                End Try

            ' NoConvert creates nothing here; convertProc draws the labelled rectangle.
            Case InfoForConvert.eConvertMode.NoConvert

            Case Else
                ' Modes not listed above yield Nothing.
                Return Nothing
        End Select

        Return masterShape
    End Function
    ''' <summary>
    ''' Declared without a return type, so under Option Strict Off it returns an Object holding a
    ''' Boolean, and callers compare it to True. Only Word sources can answer True. On version
    ''' string "12.0" that happens for diagrams and canvases. On "14.0" or "15.0" it also happens
    ''' for groups and anything isCalloutGroup accepts.
    ''' </summary>
    Public Function isPasteSpecial(ByVal info As InfoForConvert)
        If info.FileKind = ConvertRange.eFileKind.word Then
            If GetAppVersion(ConvertRange.eFileKind.word) = "12.0" Then
                If Me.Type = MsoShapeType.msoDiagram OrElse Me.Type = MsoShapeType.msoCanvas Then
                    Return True
                End If
            ElseIf GetAppVersion(ConvertRange.eFileKind.word) = "14.0" OrElse GetAppVersion(ConvertRange.eFileKind.word) = "15.0" Then
                If Me.isCalloutGroup() OrElse Me.Type = MsoShapeType.msoDiagram OrElse Me.Type = MsoShapeType.msoGroup OrElse Me.Type = MsoShapeType.msoCanvas Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns True for a callout, or for a group or canvas with a callout among its direct
    ''' children; deeper levels are not searched.
    ''' </summary>
    Public Function isCalloutGroup() As Boolean
        If isCallout() Then
            Return True
        ElseIf Me.Type = MsoShapeType.msoGroup OrElse Me.Type = MsoShapeType.msoCanvas Then
            Dim data As AutoShapeData
            For Each data In GroupItems
                If data.isCallout Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Places and sizes a created shape from the source box. centerX and centerY turn the top-left
    ''' point box into a centre in page inches. For PinX 72, Width 144 and a 0.5 inch left margin,
    ''' centerX is (72 + 72) / 72 + 0.5 = 2.5. Y is measured down from the top margin and then
    ''' subtracted from the page height, because the page's Y grows upward.
    ''' </summary>
    Private Sub setShapeTransform(ByVal shape As Visio.Shape, ByVal data As AutoShapeData, ByVal parentData As AutoShapeData, ByVal page As Visio.Page, ByVal pageInfo As InfoForConvert.PageInfoStruct, ByVal convertMode As InfoForConvert.eConvertMode, ByVal info As InfoForConvert)
        Try
            Dim centerX As Double = (data.PinX + data.Width * 0.5) / 72 + pageInfo.PageLeftMargin
            Dim centerY As Double = pageInfo.PageHeight - pageInfo.PageTopMargin - (data.PinY + data.Height * 0.5) / 72

            Select Case convertMode


                Case InfoForConvert.eConvertMode.ToShape

                    ' Lines and connectors are set by end points. The box's top-left and
                    ' bottom-right corners form the diagonal, flips swap the ends, and the
                    ' direction is then turned about the centre by the negated rotation, keeping
                    ' the length. Example: PinX 0, PinY 0, Width 72, Height 0, no margins, page
                    ' height 11. That gives begin (0, 11), end (1, 11), centre (0.5, 11) and
                    ' length 1. With Rotation 90, rad goes from 0 to -π/2, giving begin (0.5,
                    ' 11.5) and end (0.5, 10.5).
                    If data.Connector Or data.Type = MsoShapeType.msoLine Then
                        Dim beginX As Double = data.PinX / 72 + pageInfo.PageLeftMargin
                        Dim beginY As Double = pageInfo.PageHeight - pageInfo.PageTopMargin - data.PinY / 72
                        Dim endX As Double = (data.PinX + data.Width) / 72 + pageInfo.PageLeftMargin
                        Dim endY As Double = pageInfo.PageHeight - pageInfo.PageTopMargin - (data.PinY + data.Height) / 72

                        ' Length is measured before the flips, since swapping the ends does not
                        ' change it.
                        Dim length As Double = Math.Sqrt(Math.Pow(endX - beginX, 2) + Math.Pow(endY - beginY, 2))

                        If data.HorizontalFlip Then
                            Dim temp As Double
                            temp = beginX
                            beginX = endX
                            endX = temp
                        End If
                        If data.VerticalFlip Then
                            Dim temp As Double
                            temp = beginY
                            beginY = endY
                            endY = temp
                        End If
                        ' The angle runs from begin to centre, so after the rotation term the ends
                        ' sit half a length either side of the centre.
                        Dim rad As Double = Math.Atan2(centerY - beginY, centerX - beginX)
                        rad = rad + 2 * Math.PI * (-data.Rotation / 360)
                        beginX = centerX - length * 0.5 * Math.Cos(rad)
                        beginY = centerY - length * 0.5 * Math.Sin(rad)
                        endX = centerX + length * 0.5 * Math.Cos(rad)
                        endY = centerY + length * 0.5 * Math.Sin(rad)
                        ' Children of a group take coordinates in the parent shape's local frame,
                        ' so page points are converted through the parent's DroppedShape first.
                        If parentData Is Nothing Then
                            shape.SetBegin(beginX, beginY)
                            shape.SetEnd(endX, endY)
                        Else
                            Dim parentX As Double
                            Dim parentY As Double
                            parentData.DroppedShape.TransformXYFrom(page.PageSheet, beginX, beginY, parentX, parentY)
                            shape.SetBegin(parentX, parentY)
                            parentData.DroppedShape.TransformXYFrom(page.PageSheet, endX, endY, parentX, parentY)
                            shape.SetEnd(parentX, parentY)
                        End If

                    Else

                        Dim newWidth As Double = data.Width / 72
                        Dim newHeight As Double = data.Height / 72
                        Dim angle As Integer
                        ' If the master itself is turned a quarter turn, width and height are
                        ' swapped so the turned shape still covers the source box. For example, a
                        ' 2 x 1 inch box on a 90-degree master gets Width 1 and Height 2.
                        angle = shape.Cells("Angle").ResultInt(Visio.VisUnitCodes.visAngleUnits, 0)
                        If angle = 90 Or angle = 270 Then
                            Dim temp As Double
                            temp = newWidth
                            newWidth = newHeight
                            newHeight = temp
                        End If

                        ' The Force setters write the cells even where the master guards them.
                        shape.Cells("Width").ResultIUForce = newWidth
                        shape.Cells("Height").ResultIUForce = newHeight
                        ' The offset from centre to pin depends on the final size, the master's
                        ' angle, its flips and its local pin, so it is computed after resizing.
                        ' Adding the offset turns the box centre into the point that SetCenter
                        ' should receive.
                        Dim oldAngle As Double
                        Dim oldFlipX As Boolean
                        Dim oldFlipY As Boolean
                        Dim oldLocPinX As Double
                        Dim oldLocPinY As Double
                        oldAngle = shape.Cells("Angle").ResultIU
                        oldFlipX = shape.Cells("FlipX").ResultIU <> 0
                        oldFlipY = shape.Cells("FlipY").ResultIU <> 0
                        oldLocPinX = shape.Cells("LocPinX").ResultIU
                        oldLocPinY = shape.Cells("LocPinY").ResultIU
                        Dim centerToPinX As Double
                        Dim centerToPinY As Double
                        Visio_GetCenterPoint(oldAngle, newWidth, newHeight, oldLocPinX, oldLocPinY, oldFlipX, oldFlipY, centerToPinX, centerToPinY)
                        centerX = centerX + centerToPinX
                        centerY = centerY + centerToPinY

                        If parentData Is Nothing Then
                            ' Top-level shapes use page inches directly, and nested ones are
                            ' converted into the parent's local frame first.
                            shape.SetCenter(centerX, centerY)
                        Else
                            Dim parentX As Double
                            Dim parentY As Double
                            parentData.DroppedShape.TransformXYFrom(page.PageSheet, centerX, centerY, parentX, parentY)
                            shape.SetCenter(parentX, parentY)

                        End If
                        If data.Rotation = 0 Then
                        End If
                        ' The source rotation is appended to the master's own Angle formula,
                        ' negated, and inside a group corrected by the parent's rotation, which
                        ' the group already carries. Example: formula "0 deg" with Rotation 30 and
                        ' no parent gives "0 deg+-30 deg". With a parent also at 30, the added
                        ' term is "+0 deg".
                        Dim formula As String
                        formula = shape.Cells("Angle").Formula
                        If parentData Is Nothing Then
                            formula = formula & String.Format("+{0} deg", -data.Rotation)
                        Else
                            formula = formula & String.Format("+{0} deg", -data.Rotation + parentData.Rotation)
                        End If
                        shape.Cells("Angle").FormulaForce = formula
                    End If


                ' Pictures are centred on the source box first. ToImage2 always takes the source
                ' size. Paste-special images take it too, except for a group holding a callout.
                ' Ordinary pastes keep their pasted size divided by WidthRatio and HeightRatio.
                Case InfoForConvert.eConvertMode.ToImage, InfoForConvert.eConvertMode.ToImage2


                    shape.SetCenter(centerX, centerY)
                    Dim newWidth As Double
                    Dim newHeight As Double
                    newWidth = data.Width / 72
                    newHeight = data.Height / 72


                    If convertMode = InfoForConvert.eConvertMode.ToImage2 Then
                        shape.Cells("Width").ResultIUForce = newWidth
                        shape.Cells("Height").ResultIUForce = newHeight
                    Else

                        If isPasteSpecial(info) = True Then
                            If Not isCalloutGroup() OrElse Me.Type <> MsoShapeType.msoGroup Then
                                shape.Cells("Width").ResultIUForce = newWidth
                                shape.Cells("Height").ResultIUForce = newHeight
                            End If
                        Else
                            ' For example, a pasted width of 3 inches with WidthRatio 1.5 becomes
                            ' 2 inches.
                            shape.Cells("Width").ResultIUForce = shape.Cells("Width").ResultIU / Me.WidthRatio
                            shape.Cells("Height").ResultIUForce = shape.Cells("Height").ResultIU / Me.HeightRatio
                        End If
                    End If


                ' Copied pictures take the source size only at 0 and 180 degrees. At 90 and 270
                ' the sides are swapped, and any other angle keeps the pasted size.
                Case InfoForConvert.eConvertMode.CopyPicture


                    shape.SetCenter(centerX, centerY)


                    Dim newWidth As Double
                    Dim newHeight As Double
                    newWidth = data.Width / 72
                    newHeight = data.Height / 72
                    If data.Rotation = 0 OrElse data.Rotation = 180 Then
                        shape.Cells("Width").ResultIUForce = newWidth
                        shape.Cells("Height").ResultIUForce = newHeight
                    ElseIf data.Rotation = 90 OrElse data.Rotation = 270 Then
                        shape.Cells("Width").ResultIUForce = newHeight
                        shape.Cells("Height").ResultIUForce = newWidth
                    End If

                ' Callouts are centred on the box that also covers their control handles, not on
                ' the shape box alone. The ratio resize is skipped when the Word version string is
                ' "14.0". That check always queries the Word version, whatever info.FileKind is.
                Case InfoForConvert.eConvertMode.CopyCallout


                    Dim calloutBoxLeft As Double = 0
                    Dim calloutBoxTop As Double = 0
                    Dim calloutBoxWidth As Double = 0
                    Dim calloutBoxHeight As Double = 0

                    ' The box is in source points like PinX and PinY, so it goes through the same
                    ' centre formula below.
                    Me.calcCalloutBox(calloutBoxLeft, calloutBoxTop, calloutBoxWidth, calloutBoxHeight)

                    If GetAppVersion(ConvertRange.eFileKind.word) <> "14.0" Then
                        shape.Cells("Width").ResultIUForce = shape.Cells("Width").ResultIU / Me.WidthRatio
                        shape.Cells("Height").ResultIUForce = shape.Cells("Height").ResultIU / Me.HeightRatio

                    End If

                    centerX = (calloutBoxLeft + calloutBoxWidth * 0.5) / 72 + pageInfo.PageLeftMargin
                    centerY = pageInfo.PageHeight - pageInfo.PageTopMargin - (calloutBoxTop + calloutBoxHeight * 0.5) / 72

                    If Me.Rotation <> 0 Then

                    End If


                    shape.SetCenter(centerX, centerY)

            End Select
        Catch ex As Exception
            ' A failure leaves the shape where, and as large as, it was at that point; the rest of
            ' the conversion goes on.
            Dim convertLog As ConvertLog
            convertLog = New ConvertLog
            convertLog.Message = My.Resources.AutoShapeData_setShapeTransform_ErrCommon
            convertLog.Exception = ex
            convertLog.Kind = ConvertLog.LogKings._Error
            data.ConvertLogs.Add(convertLog)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the source-space box, in points, that spans the shape and all its control handles.
    ''' The range starts at 0 to 1, so the shape's own box is always inside. Example: handle (-0.5,
    ''' 1.2), Width 100, Height 50, PinX 10, PinY 20. This gives ax -0.5 and by 1.2, so boxWidth
    ''' 150, boxHeight 60, left -40 and top 20.
    ''' </summary>
    Private Sub calcCalloutBox(ByRef left As Double, ByRef top As Double, ByRef boxWidth As Double, ByRef boxHeight As Double)
        Dim ch As CalloutControlHandle

        Dim ax As Double
        Dim ay As Double
        Dim bx As Double
        Dim by As Double


        bx = 1
        by = 1
        ax = 0
        ay = 0

        ' A single ElseIf is enough because bx starts at 1 and ax at 0, so a value above bx can
        ' never also be below ax.
        For Each ch In Me.mCalloutControlHandles
            If ch.X > bx Then
                bx = ch.X
            ElseIf ch.X < ax Then
                ax = ch.X
            End If

            If ch.Y > by Then
                by = ch.Y
            ElseIf ch.Y < ay Then
                ay = ch.Y
            End If

        Next
        boxWidth = (bx - ax) * Me.Width
        boxHeight = (by - ay) * Me.Height
        left = Me.PinX + ax * Me.Width
        top = Me.PinY + ay * Me.Height

    End Sub

    ''' <summary>
    ''' Returns the bounding box, in source points with Y growing downward, of every vertex
    ''' getVertices reports, so rotation, line weight and callout handles are included. firstTime
    ''' seeds all four edges from the first vertex. With no vertices (a group without items), left
    ''' and top keep the caller's values while width and height become -left and -top.
    ''' </summary>
    Public Sub GetBound(ByRef left As Double, ByRef top As Double, ByRef width As Double, ByRef height As Double)
        Dim vertices As List(Of PointF)
        vertices = getVertices()

        Dim firstTime As Boolean
        firstTime = True
        Dim right As Double
        Dim bottom As Double
        Dim ver As PointF

        For Each ver In vertices

            If ver.X < left Or firstTime Then
                left = ver.X
            End If

            If ver.X > right Or firstTime Then
                right = ver.X
            End If


            If ver.Y < top Or firstTime Then
                top = ver.Y
            End If

            If ver.Y > bottom Or firstTime Then
                bottom = ver.Y
            End If

            firstTime = False
        Next

        width = right - left
        height = bottom - top


    End Sub

    ''' <summary>
    ''' A leaf gives its four corners plus its callout handle points, pushed out by half the line
    ''' weight and rotated about its centre. A group gives the union of its children's vertices
    ''' without applying its own rotation.
    ''' </summary>
    Private Function getVertices() As List(Of PointF)
        Dim center As PointF
        center.X = CSng(Me.PinX + Me.Width * 0.5)
        center.Y = CSng(Me.PinY + Me.Height * 0.5)

        Dim boundVertices As List(Of PointF)
        boundVertices = New List(Of PointF)

        ' A shape with no GroupItems is treated as a leaf.
        If Me.GroupItems.Count = 0 Then

            boundVertices.Add(New PointF(CSng(Me.PinX), CSng(Me.PinY)))
            boundVertices.Add(New PointF(CSng(Me.PinX + Me.Width), CSng((Me.PinY))))
            boundVertices.Add(New PointF(CSng(Me.PinX + Me.Width), CSng(Me.PinY + Me.Height)))
            boundVertices.Add(New PointF(CSng(Me.PinX), CSng(Me.PinY + Me.Height)))

            ' Handles at fractions outside 0 to 1 extend the bounds. For example, X -0.5 on a
            ' 100-point-wide shape at PinX 10 adds a point at X -40.
            If Me.mCalloutControlHandles IsNot Nothing Then
                Dim i As Integer
                For i = 0 To Me.mCalloutControlHandles.Count - 1
                    Dim ch As CalloutControlHandle
                    ch = Me.mCalloutControlHandles.Item(i)

                    Dim vertice As New PointF()
                    vertice.X = CSng(Me.PinX + Me.Width * ch.X)
                    vertice.Y = CSng(Me.PinY + Me.Height * ch.Y)
                    boundVertices.Add(vertice)

                Next
            End If


            ' Each point moves half the line weight away from the centre on both axes. For
            ' example, a 100 x 50 box at 0,0 with weight 2 spans -1 to 101 by -1 to 51. A point
            ' exactly on a centre line moves to the plus side.
            If Me.LineData IsNot Nothing AndAlso Me.LineData.Visible Then
                Dim i As Integer
                For i = 0 To boundVertices.Count - 1
                    Dim ver As PointF
                    ver = boundVertices.Item(i)
                    If ver.X < center.X Then
                        ver.X = CSng(ver.X - Me.LineData.Weight * 0.5)

                    Else
                        ver.X = CSng(ver.X + Me.LineData.Weight * 0.5)
                    End If

                    If ver.Y < center.Y Then
                        ver.Y = CSng(ver.Y - Me.LineData.Weight * 0.5)

                    Else
                        ver.Y = CSng(ver.Y + Me.LineData.Weight * 0.5)
                    End If

                    boundVertices.Item(i) = ver
                Next i
            End If

            ' Rotates each point about the centre by Rotation degrees, keeping its distance; in
            ' the Y-down source space a positive angle turns clockwise on screen.
            If Me.Rotation <> 0 Then
                Dim i As Integer
                For i = 0 To boundVertices.Count - 1
                    Dim ver As PointF
                    ver = boundVertices.Item(i)
                    Dim dx As Single
                    Dim dy As Single
                    dx = ver.X - center.X
                    dy = ver.Y - center.Y
                    Dim diagonal As Double
                    diagonal = Math.Sqrt(dx ^ 2 + dy ^ 2)
                    Dim angle As Double
                    angle = Math.Atan2(dy, dx)
                    angle = angle + Me.Rotation * (Math.PI / 180)
                    ver.X = CSng(center.X + diagonal * Math.Cos(angle))
                    ver.Y = CSng(center.Y + diagonal * Math.Sin(angle))
                    boundVertices.Item(i) = ver
                Next i
            End If
        Else
            Dim data As AutoShapeData
            For Each data In GroupItems
                ' Nested groups recurse, so the list ends up holding every leaf's points.
                boundVertices.AddRange(data.getVertices())
            Next
        End If
        Return boundVertices

    End Function


    ''' <summary>
    ''' Copies line and fill settings onto the shape and then onto each of its sub-shapes. Warnings
    ''' are written only by the top call (isChild False), so a master made of several sub-shapes
    ''' reports each problem once.
    ''' </summary>
    Private Sub setLineAndFill(ByVal shape As Visio.Shape, ByVal data As AutoShapeData, ByVal isChild As Boolean)
        Try
            If data.LineData IsNot Nothing Then
                ' A shape whose LinePattern is already 0 keeps all its line cells untouched.
                If shape.Cells("LinePattern").ResultIU = 0 Then
                Else

                    shape.Cells("BeginArrow").ResultIUForce = data.LineData.VisioBeginArrow
                    shape.Cells("EndArrow").ResultIUForce = data.LineData.VisioEndArrow

                    ' With a mixed pattern the colour is written only when it differs from
                    ' 16777215; with any other pattern it is always written.
                    If data.LineData.Pattern = LineData.MsoPatternType.msoPatternMixed Then
                        If data.LineData.ForeColorRGB <> 16777215 Then
                            shape.Cells("LineColor").FormulaForce = _SharedVisio.ColorToRGBString(data.LineData.ForeColorRGB)
                        End If
                    Else
                        shape.Cells("LineColor").FormulaForce = _SharedVisio.ColorToRGBString(data.LineData.ForeColorRGB)
                    End If

                    ' Weight is written through visPoints, so it stays in points; transparency is
                    ' copied as a plain value.
                    shape.Cells("LineWeight").Result(Visio.VisUnitCodes.visPoints) = data.LineData.Weight
                    shape.Cells("LineColorTrans").ResultIUForce = data.LineData.Transparency
                    If data.LineData.Visible Then

                        If Not isChild Then
                            ' The warnings mark what the stencil shape can't show: a non-mixed
                            ' pattern, a non-single line style and any non-medium arrowhead.
                            If data.LineData.Pattern <> LineData.MsoPatternType.msoPatternMixed Then
                                Dim convertLog As ConvertLog
                                convertLog = New ConvertLog
                                convertLog.Message = My.Resources.AutoShapeData_setLineAndFill_ErrLinePattern
                                convertLog.Kind = ConvertLog.LogKings.Warning
                                data.ConvertLogs.Add(convertLog)
                            End If
                            If data.LineData.Style <> LineData.MsoLineStyle.msoLineSingle Then
                                Dim convertLog As ConvertLog
                                convertLog = New ConvertLog
                                convertLog.Message = My.Resources.AutoShapeData_setLineAndFill_ErrLineStyle
                                convertLog.Kind = ConvertLog.LogKings.Warning
                                data.ConvertLogs.Add(convertLog)
                            End If

                            ' Any non-medium arrowhead length or width sets both arrow sizes to 2,
                            ' since the diagram cells hold one size per end instead of separate
                            ' length and width.
                            If data.LineData.BeginArrowheadLength <> LineData.MsoArrowheadLength.msoArrowheadLengthMedium Or data.LineData.BeginArrowheadWidth <> LineData.MsoArrowheadWidth.msoArrowheadWidthMedium Or _
                            data.LineData.EndArrowheadLength <> LineData.MsoArrowheadLength.msoArrowheadLengthMedium Or data.LineData.EndArrowheadWidth <> LineData.MsoArrowheadWidth.msoArrowheadWidthMedium Then
                                shape.Cells("BeginArrowSize").ResultIUForce = 2
                                shape.Cells("EndArrowSize").ResultIUForce = 2
                                Dim convertLog As ConvertLog
                                convertLog = New ConvertLog
                                convertLog.Message = My.Resources.AutoShapeData_setLineAndFill_ErrLineArrowSize
                                convertLog.Kind = ConvertLog.LogKings.Warning
                                data.ConvertLogs.Add(convertLog)
                            End If

                        End If
                        ' A visible line takes the converted pattern, and an invisible one is
                        ' switched off with pattern 0.
                        shape.Cells("LinePattern").ResultIUForce = data.LineData.VisioLinePattern
                    Else
                        shape.Cells("LinePattern").ResultIUForce = 0
                    End If
                End If
            End If

            If data.FillData IsNot Nothing Then
                ' Fill follows the same rule: a master with FillPattern 0 is left alone. Otherwise
                ' colour and transparency are copied, and FillPattern becomes 1 when visible and 0
                ' when not. Only a non-solid fill type warns.
                If shape.Cells("FillPattern").ResultIU = 0 Then
                Else


                    shape.Cells("FillForegnd").FormulaForce = _SharedVisio.ColorToRGBString(data.FillData.ForeColorRGB)
                    shape.Cells("FillForegndTrans").ResultIUForce = data.FillData.Transparency
                    If data.FillData.Visible Then
                        If Not isChild Then
                            If data.FillData.Type <> FillData.MsoFillType.msoFillSolid Then
                                Dim convertLog As ConvertLog
                                convertLog = New ConvertLog
                                convertLog.Message = My.Resources.AutoShapeData_setLineAndFill_ErrFillEffect
                                convertLog.Kind = ConvertLog.LogKings.Warning
                                data.ConvertLogs.Add(convertLog)
                            End If
                        End If
                        shape.Cells("FillPattern").ResultIUForce = 1
                    Else
                        shape.Cells("FillPattern").ResultIUForce = 0

                    End If


                End If
            End If
            Dim childShape As Visio.Shape
            ' Sub-shapes get the same data with isChild True. For a ToShape group this runs before
            ' its children are converted, while the group is still empty.
            For Each childShape In shape.Shapes
                setLineAndFill(childShape, data, True)
            Next

        Catch ex As Exception
            Dim convertLog As ConvertLog
            convertLog = New ConvertLog
            convertLog.Message = My.Resources.AutoShapeData_setLineAndFill_ErrCommon
            convertLog.Exception = ex
            convertLog.Kind = ConvertLog.LogKings._Error
            data.ConvertLogs.Add(convertLog)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the source text and its formatting into the shape that holds the text, as found by
    ''' _SharedVisio.GetTextEditShape. That call also reports whether the text angle needs an extra
    ''' 180 degrees. A shape without TextData has its text cleared, so no default master text
    ''' remains.
    ''' </summary>
    Private Sub setShapeText(ByVal shape As Visio.Shape, ByVal data As AutoShapeData, ByVal info As InfoForConvert, ByRef objShape As Object, ByRef objShapes As Object, ByVal parentData As AutoShapeData)

        Try

            If data.TextData IsNot Nothing Then


                Dim textAngleBeforeIsEx As Boolean
                Dim textEditShape As Visio.Shape
                textEditShape = _SharedVisio.GetTextEditShape(shape, textAngleBeforeIsEx)


                ' Plain text is written first, and the character runs below address it by
                ' position, so their BeginPos and EndPos must index this same text.
                textEditShape.Text = data.TextData.Text


                Dim isVerticalText As Boolean
                isVerticalText = False
                ' Word and other sources differ only for HorizontalRotatedFarEast, which is
                ' horizontal for Word and vertical otherwise. Upward and downward text has no
                ' counterpart, so it is made vertical with a warning.
                If info.FileKind = ConvertRange.eFileKind.word Then

                    Select Case data.TextData.Orientation
                        Case FlowchartConverter.TextData.MsoTextOrientation.msoTextOrientationHorizontal, FlowchartConverter.TextData.MsoTextOrientation.msoTextOrientationHorizontalRotatedFarEast
                            textEditShape.Cells("TextDirection").ResultIUForce = 0
                        Case FlowchartConverter.TextData.MsoTextOrientation.msoTextOrientationVertical
                            textEditShape.Cells("TextDirection").ResultIUForce = 1
                            isVerticalText = True
                        Case FlowchartConverter.TextData.MsoTextOrientation.msoTextOrientationVerticalFarEast
                            textEditShape.Cells("TextDirection").ResultIUForce = 1
                            isVerticalText = True
                        Case FlowchartConverter.TextData.MsoTextOrientation.msoTextOrientationUpward, FlowchartConverter.TextData.MsoTextOrientation.msoTextOrientationDownward
                            textEditShape.Cells("TextDirection").ResultIUForce = 1
                            isVerticalText = True

                            Dim convertLog As ConvertLog
                            convertLog = New ConvertLog
                            convertLog.Message = My.Resources.AutoShapeData_setShapeText_ErrOrientation
                            convertLog.Kind = ConvertLog.LogKings.Warning
                            data.ConvertLogs.Add(convertLog)

                    End Select

                Else
                    Select Case data.TextData.Orientation
                        Case FlowchartConverter.TextData.MsoTextOrientation.msoTextOrientationHorizontal
                            textEditShape.Cells("TextDirection").ResultIUForce = 0
                        Case FlowchartConverter.TextData.MsoTextOrientation.msoTextOrientationVertical, FlowchartConverter.TextData.MsoTextOrientation.msoTextOrientationHorizontalRotatedFarEast
                            textEditShape.Cells("TextDirection").ResultIUForce = 1
                            isVerticalText = True
                        Case FlowchartConverter.TextData.MsoTextOrientation.msoTextOrientationVerticalFarEast
                            textEditShape.Cells("TextDirection").ResultIUForce = 1
                            isVerticalText = True
                        Case FlowchartConverter.TextData.MsoTextOrientation.msoTextOrientationUpward, FlowchartConverter.TextData.MsoTextOrientation.msoTextOrientationDownward
                            textEditShape.Cells("TextDirection").ResultIUForce = 1
                            isVerticalText = True

                            Dim convertLog As ConvertLog
                            convertLog = New ConvertLog
                            convertLog.Message = My.Resources.AutoShapeData_setShapeText_ErrOrientation
                            convertLog.Kind = ConvertLog.LogKings.Warning
                            data.ConvertLogs.Add(convertLog)

                    End Select
                End If


                ' Horizontal and vertical alignments map in order to 0 to 4, and unknown values
                ' become 0.
                Dim horzAlign As Integer
                Select Case data.TextData.HorizontalAlignment
                    Case FlowchartConverter.TextData.oacHAlign.oacHAlignLeft
                        horzAlign = 0
                    Case FlowchartConverter.TextData.oacHAlign.oacHAlignCenter
                        horzAlign = 1
                    Case FlowchartConverter.TextData.oacHAlign.oacHAlignRight
                        horzAlign = 2
                    Case FlowchartConverter.TextData.oacHAlign.oacHAlignJustify
                        horzAlign = 3
                    Case FlowchartConverter.TextData.oacHAlign.oacHAlignDistributed
                        horzAlign = 4
                    Case Else
                        horzAlign = 0

                End Select

                Dim vertAlign As Integer
                Select Case data.TextData.VerticalAlignment
                    Case FlowchartConverter.TextData.oacVAlign.oacVAlignTop
                        vertAlign = 0
                    Case FlowchartConverter.TextData.oacVAlign.oacVAlignCenter
                        vertAlign = 1
                    Case FlowchartConverter.TextData.oacVAlign.oacVAlignBottom
                        vertAlign = 2
                    Case FlowchartConverter.TextData.oacVAlign.oacVAlignJustify
                        vertAlign = 3
                    Case FlowchartConverter.TextData.oacVAlign.oacVAlignDistributed
                        vertAlign = 4
                    Case Else
                        vertAlign = 0

                End Select

                ' Vertical justify and distributed (3 and 4) aren't kept; they become middle (1)
                ' with a warning.
                If vertAlign > 2 Then
                    vertAlign = 1

                    Dim convertLog As ConvertLog
                    convertLog = New ConvertLog
                    convertLog.Message = My.Resources.AutoShapeData_setShapeText_ErrVerticalAlign
                    convertLog.Kind = ConvertLog.LogKings.Warning
                    data.ConvertLogs.Add(convertLog)
                End If
                textEditShape.Cells("Para.HorzAlign").ResultIUForce = horzAlign
                textEditShape.Cells("VerticalAlign").ResultIUForce = vertAlign

                ' Explicit margins are converted from points to inches; with AutoMargins the
                ' master's own margins stay.
                If Not data.TextData.AutoMargins Then
                    textEditShape.Cells("BottomMargin").ResultIUForce = data.TextData.MarginBottom / 72
                    textEditShape.Cells("LeftMargin").ResultIUForce = data.TextData.MarginLeft / 72
                    textEditShape.Cells("RightMargin").ResultIUForce = data.TextData.MarginRight / 72
                    textEditShape.Cells("TopMargin").ResultIUForce = data.TextData.MarginTop / 72
                End If

                ' The text transform row has to exist before TxtAngle can be written below.
                If textEditShape.RowExists(Visio.VisSectionIndices.visSectionObject, Visio.VisRowIndices.visRowTextXForm, Visio.VisExistsFlags.visExistsAnywhere) = 0 Then
                    textEditShape.AddRow(Visio.VisSectionIndices.visSectionObject, Visio.VisRowIndices.visRowTextXForm, 0)
                End If

                ' For Word sources only, TxtAngle cancels the shape's Angle so the text stays at
                ' page angle 0. It is turned a further 180 degrees when GetTextEditShape reported
                ' so.
                If info.FileKind = ConvertRange.eFileKind.word Then
                    If textAngleBeforeIsEx Then
                        textEditShape.Cells("TxtAngle").FormulaForce = "ANGLETOLOC(0 deg,ThePage!PageWidth,Angle)+180 deg"
                    Else
                        textEditShape.Cells("TxtAngle").FormulaForce = "ANGLETOLOC(0 deg,ThePage!PageWidth,Angle)"
                    End If
                End If

                ' Here the formatted text is pasted from the source through the clipboard instead.
                ' The last character of the result is then deleted, and the run-by-run formatting
                ' below is skipped.
                If data.TextData.DoCopyText Then
                    info.FileEditor.CopyText(objShapes, objShape, data)

                    ' Characters spans the whole text here, so the paste replaces the text written
                    ' above.
                    textEditShape.Characters.Paste()
                    With textEditShape.Characters
                        .Begin = textEditShape.CharCount - 1
                        .End = textEditShape.CharCount
                        .Delete()
                    End With
                    Return
                End If

                Dim hasMsUiGothicText As Boolean
                Dim useJpThemeFont As Boolean
                hasMsUiGothicText = False
                useJpThemeFont = False
                Dim appendData As CharactersData
                ' Each run's 1-based BeginPos and EndPos become the 0-based Begin and End of a
                ' character range; for example, run 1 to 5 becomes 0 to 4.
                For Each appendData In data.TextData.Characters
                    With textEditShape.Characters
                        .Begin = appendData.BeginPos - 1
                        .End = appendData.EndPos - 1

                        ' Writing a size to the range makes it a character row of its own.
                        ' CharPropsRow(0) returns that row so size and colour can be set through
                        ' CellsSRC, and the real size replaces this value below.
                        .CharProps(Visio.VisCellIndices.visCharacterSize) = -1

                        Dim idx As Integer
                        idx = .CharPropsRow(0)

                        Dim latinFontID As Short
                        ' The theme font names held in the resources are not looked up; they get
                        ' font ID 0 and set useJpThemeFont. Other names are resolved through
                        ' GetFontID, where 0 means not found.
                        Select Case appendData.FontData.Name
                            Case My.Resources.WordFileEditor_getThemeFontName_BodyFontNameFarEast, My.Resources.WordFileEditor_getThemeFontName_HeadFontNameFarEast
                                useJpThemeFont = True
                                latinFontID = 0
                            Case Else
                                latinFontID = GetFontID(shape.Document, appendData.FontData.Name)
                        End Select
                        Dim farEastFontID As Short
                        Select Case appendData.FontData.NameFarEast
                            Case My.Resources.WordFileEditor_getThemeFontName_BodyFontNameFarEast, My.Resources.WordFileEditor_getThemeFontName_HeadFontNameFarEast
                                useJpThemeFont = True
                                farEastFontID = 0
                            Case Else
                                farEastFontID = GetFontID(shape.Document, appendData.FontData.NameFarEast)
                        End Select

                        ' Missing fonts are replaced by font 7: on both sides when neither was
                        ' found, and only on the missing side otherwise. hasMsUiGothicText records
                        ' a substitution, unless a theme font has been met on this run or an
                        ' earlier one, because useJpThemeFont is never reset within the loop.
                        If latinFontID = 0 AndAlso farEastFontID = 0 Then
                            If Not useJpThemeFont Then
                                hasMsUiGothicText = True
                            End If
                            .CharProps(Visio.VisCellIndices.visCharacterFont) = 7
                            .CharProps(Visio.VisCellIndices.visCharacterAsianFont) = 7


                        ElseIf latinFontID <> 0 AndAlso farEastFontID <> 0 Then
                            .CharProps(Visio.VisCellIndices.visCharacterFont) = latinFontID
                            .CharProps(Visio.VisCellIndices.visCharacterAsianFont) = farEastFontID
                        Else
                            If Not useJpThemeFont Then
                                hasMsUiGothicText = True
                            End If
                            If farEastFontID <> 0 Then
                                .CharProps(Visio.VisCellIndices.visCharacterFont) = 7
                                .CharProps(Visio.VisCellIndices.visCharacterAsianFont) = farEastFontID
                            Else
                                .CharProps(Visio.VisCellIndices.visCharacterFont) = latinFontID
                                .CharProps(Visio.VisCellIndices.visCharacterAsianFont) = 7
                            End If
                        End If
                        ' Size goes through visPoints and colour through an RGB formula string,
                        ' both on the run's own row.
                        textEditShape.CellsSRC(Visio.VisSectionIndices.visSectionCharacter, idx, Visio.VisCellIndices.visCharacterSize).Result(Visio.VisUnitCodes.visPoints) = appendData.FontData.Size
                        textEditShape.CellsSRC(Visio.VisSectionIndices.visSectionCharacter, idx, Visio.VisCellIndices.visCharacterColor).FormulaForce = _SharedVisio.ColorToRGBString(appendData.FontData.Color)

                        ' Style bits are 1 for bold, 2 for italic and 4 for underline; for
                        ' example, bold italic underlined text gives 7.
                        Dim charStyle As Integer
                        charStyle = 0

                        If appendData.FontData.Bold Then
                            charStyle = charStyle + 1
                        End If

                        If appendData.FontData.Italic Then
                            charStyle = charStyle + 2
                        End If

                        Dim isDoubleUnderline As Boolean
                        isDoubleUnderline = False
                        Select Case appendData.FontData.Underline
                            Case FontData.oacTextUnderline.oacUnderlineDashHeavyLine, FontData.oacTextUnderline.oacUnderlineDashLine, FontData.oacTextUnderline.oacUnderlineDashLongHeavyLine, FontData.oacTextUnderline.oacUnderlineDashLongLine, _
                                FontData.oacTextUnderline.oacUnderlineDotDashHeavyLine, FontData.oacTextUnderline.oacUnderlineDotDashLine, FontData.oacTextUnderline.oacUnderlineDotDotDashHeavyLine, FontData.oacTextUnderline.oacUnderlineDotDotDashLine, _
                                FontData.oacTextUnderline.oacUnderlineDottedHeavyLine, FontData.oacTextUnderline.oacUnderlineDottedLine, FontData.oacTextUnderline.oacUnderlineHeavyLine, FontData.oacTextUnderline.oacUnderlineSingleLine, _
                                FontData.oacTextUnderline.oacUnderlineWavyHeavyLine, FontData.oacTextUnderline.oacUnderlineWavyLine, FontData.oacTextUnderline.oacUnderlineWords
                                charStyle = charStyle + 4
                            ' Double underlines also set the underline bit, and additionally turn
                            ' on the separate double-underline cell.
                            Case FontData.oacTextUnderline.oacUnderlineDoubleLine, FontData.oacTextUnderline.oacUnderlineWavyDoubleLine
                                charStyle = charStyle + 4
                                isDoubleUnderline = True
                        End Select
                        .CharProps(Visio.VisCellIndices.visCharacterStyle) = charStyle
                        If (isDoubleUnderline) Then
                            .CharProps(Visio.VisCellIndices.visCharacterDblUnderline) = 1
                        End If

                        .CharProps(Visio.VisCellIndices.visCharacterStrikethru) = appendData.FontData.Strikethrough
                        .CharProps(Visio.VisCellIndices.visCharacterDoubleStrikethrough) = appendData.FontData.DoubleStrikethrough

                        ' Superscript wins when both superscript and subscript are set; with
                        ' neither, the position cell is left as it was.
                        If appendData.FontData.Superscript Then
                            .CharProps(Visio.VisCellIndices.visCharacterPos) = Visio.VisCellVals.visPosSuper
                        ElseIf appendData.FontData.Subscript Then
                            .CharProps(Visio.VisCellIndices.visCharacterPos) = Visio.VisCellVals.visPosSub
                        End If

                        ' Spacing is written as given, with no unit conversion.
                        .CharProps(Visio.VisCellIndices.visCharacterLetterspace) = appendData.FontData.Spacing

                    End With
                Next
                ' Font warnings are logged once per shape after all runs, not once per run.
                If hasMsUiGothicText Then
                    data.ConvertLogs.Add(New ConvertLog(My.Resources.AutoShapeData_setShapeText_ErrNotFoundFont, Nothing, ConvertLog.LogKings.Warning))
                End If
                If useJpThemeFont Then
                    data.ConvertLogs.Add(New ConvertLog(My.Resources.AutoShapeData_setShapeText_ErrUseJpThemeFont, Nothing, ConvertLog.LogKings.Warning))
                End If
            Else
                shape.Text = ""
            End If
        Catch ex As Exception
            Dim convertLog As ConvertLog
            convertLog = New ConvertLog
            convertLog.Message = My.Resources.AutoShapeData_setShapeText_ErrCommon
            convertLog.Exception = ex
            convertLog.Kind = ConvertLog.LogKings._Error
            data.ConvertLogs.Add(convertLog)
        End Try
    End Sub

    ''' <summary>
    ''' Glues connector ends for this data and its descendants. Call it only after every shape has
    ''' been converted, because ends are glued to the targets' DroppedShape. The page sheet is the
    ''' coordinate frame for top-level connectors.
    ''' </summary>
    Public Sub ConnectVisioShapes(ByVal datas As AutoShapeDatas, ByVal page As Visio.Page)
        connectProc(Me, datas, page.PageSheet)
    End Sub

    ''' <summary>
    ''' parent is the shape whose local coordinates the connector's BeginX, BeginY, EndX and EndY
    ''' use: the page sheet at top level, and the enclosing group's DroppedShape below it.
    ''' </summary>
    Private Sub connectProc(ByVal data As AutoShapeData, ByVal datas As AutoShapeDatas, ByVal parent As Visio.Shape)
        Try
            If data.Connector Then
                If data.ConnectorData.BeginConnected Then
                    Dim appendName As String = data.ConnectorData.BeginConnectedShapeName
                    Dim appendData As AutoShapeData
                    ' Targets are found by name in datas; an unknown name leaves this end unglued
                    ' and logs nothing.
                    appendData = datas.ItemFromName(appendName)
                    If appendData IsNot Nothing Then
                        Dim connectorShape As Visio.Shape
                        connectorShape = data.DroppedShape
                        Dim beginX As Visio.Cell
                        beginX = connectorShape.Cells("BeginX")
                        Dim base As Visio.Shape

                        base = appendData.DroppedShape

                        Dim parentAbsX As Double
                        parentAbsX = connectorShape.Cells("BeginX").ResultIU
                        Dim parentAbsY As Double
                        parentAbsY = connectorShape.Cells("BeginY").ResultIU
                        ' The connector end is moved from parent coordinates into the target's
                        ' local coordinates, then divided by the target's size to get the
                        ' fractional position GlueToPos needs. Example: local point (1, 0.25) on a
                        ' 2 x 1 inch target gives (0.5, 0.25). A one-dimensional target uses only
                        ' the X fraction.
                        base.TransformXYFrom(parent, parentAbsX, parentAbsY, parentAbsX, parentAbsY)
                        Dim absX As Double
                        Dim absY As Double
                        absX = parentAbsX
                        absY = parentAbsY
                        Dim relX As Double
                        Dim relY As Double
                        If base.OneD Then
                            relX = absX / base.Cells("Width").ResultIU
                            relY = 0
                        Else
                            relX = absX / base.Cells("Width").ResultIU
                            relY = absY / base.Cells("Height").ResultIU

                        End If
                        beginX.GlueToPos(base, relX, relY)

                    End If

                End If

                ' The end point is handled the same way, through EndX and EndY.
                If data.ConnectorData.EndConnected Then
                    Dim appendName As String = data.ConnectorData.EndConnectedShapeName
                    Dim appendData As AutoShapeData
                    appendData = datas.ItemFromName(appendName)
                    If appendData IsNot Nothing Then
                        Dim connectorShape As Visio.Shape
                        connectorShape = data.DroppedShape
                        Dim endX As Visio.Cell
                        endX = connectorShape.Cells("EndX")
                        Dim base As Visio.Shape

                        base = appendData.DroppedShape

                        Dim parentAbsX As Double
                        parentAbsX = connectorShape.Cells("EndX").ResultIU
                        Dim parentAbsY As Double
                        parentAbsY = connectorShape.Cells("EndY").ResultIU
                        base.TransformXYFrom(parent, parentAbsX, parentAbsY, parentAbsX, parentAbsY)
                        Dim absX As Double
                        Dim absY As Double
                        absX = parentAbsX
                        absY = parentAbsY
                        Dim relX As Double
                        Dim relY As Double
                        If base.OneD Then
                            relX = absX / base.Cells("Width").ResultIU
                            relY = 0
                        Else
                            relX = absX / base.Cells("Width").ResultIU
                            relY = absY / base.Cells("Height").ResultIU

                        End If
                        endX.GlueToPos(base, relX, relY)
                    End If
                End If
            End If
        Catch ex As Exception
            Dim convertLog As ConvertLog
            convertLog = New ConvertLog
            convertLog.Message = My.Resources.AutoShapeData_connectProc_ErrCommon
            convertLog.Exception = ex
            convertLog.Kind = ConvertLog.LogKings._Error
            data.ConvertLogs.Add(convertLog)
        End Try

        ' Children are visited outside the Try, so an error on this shape still lets its children
        ' be glued; each child uses this shape as its coordinate parent.
        Dim child As AutoShapeData
        For Each child In data.GroupItems
            connectProc(child, datas, data.DroppedShape)
        Next
    End Sub
End Class
