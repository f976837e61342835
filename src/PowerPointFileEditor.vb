Imports FlowchartConverter.PowerPointFileEditor
Imports System.Windows.Forms
Imports FlowchartConverter.AutoShapeData
Imports System.Drawing
Imports FlowchartConverter.ConnectorData

''' <summary>
''' Reads every shape on one slide of an open presentation through late-bound COM calls and turns
''' each into an AutoShapeData record. Each record holds geometry, text runs, fonts, line, fill,
''' connector ends, placeholder details, callout handles and nested group members. ConvertAutoShapes
''' drives the work in two passes under a WaitingForm: getAutoShapeData fills the records, then each
''' record's convertProc runs with the shared InfoForConvert, or in AllCopy mode the shapes that can
''' be selected together go to the clipboard as one selection. Branches depend on the version string
''' read once at construction, and every COM object fetched is passed to NAR in a Finally block.
''' </summary>
Friend Class PowerPointFileEditor
    Inherits PowerPointBase
    Implements IFileEditor

    ''' <summary>
    ''' Captured once in the constructor; every version-specific branch compares it with literals
    ''' such as "11.0", "12.0", "14.0" and "15.0", so any other value takes the Case Else paths.
    ''' </summary>
    Private mPowerPointVersion As String
    ''' <summary>
    ''' Set only by SetAutoShapeSizeRatio, then copied into every AutoShapeData and, for AllCopy,
    ''' into InfoForConvert; it stays 0.0 until that call is made.
    ''' </summary>
    Private mAutoShapeWidthRatio As Double
    Private mAutoShapeHeightRatio As Double
    ''' <summary>
    ''' Points at the log list of the record most recently created in the gathering pass of
    ''' ConvertAutoShapes.
    ''' </summary>
    Private mLogs As ConvertLogs

    ''' <summary>
    ''' The version is read from the base class here only, so all branches testing
    ''' mPowerPointVersion see this single value for the editor's lifetime.
    ''' </summary>
    Public Sub New()
        mPowerPointVersion = GetVersion()
    End Sub

    ''' <summary>
    ''' Returns the version string read at construction, which GetAppVersion passes on unchanged.
    ''' </summary>
    Public ReadOnly Property PowerPointVersion As String
        Get
            Return mPowerPointVersion
        End Get
    End Property

    Public Function GetAppVersion() As String Implements IFileEditor.GetAppVersion
        Return PowerPointVersion
    End Function

    ''' <summary>
    ''' Delegates to the base OpenPresentation with True as its third argument; GetSlideNames,
    ''' ConvertAutoShapes and the copy methods read mPptSlides and mPptPresentation from the base
    ''' class afterwards.
    ''' </summary>
    Public Sub Open(fullName As String, noFindToSave As Boolean) Implements IFileEditor.Open
        OpenPresentation(fullName, noFindToSave, True)
    End Sub

    Public Overloads Sub Dispose() Implements IFileEditor.Dispose
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' Range names are the slide labels built by GetSlideNames, which getSlideNoFromSlideName later
    ''' parses back into a slide number.
    ''' </summary>
    Public Function GetRangeNames() As String() Implements IFileEditor.GetRangeNames
        Return GetSlideNames()
    End Function

    ''' <summary>
    ''' This resource string is both the kind name given to callers and the prefix of every slide
    ''' label, so changing it changes how labels are built and parsed.
    ''' </summary>
    Public Function GetRangeKindName() As String Implements IFileEditor.GetRangeKindName
        Return My.Resources.PowerPointFileEditor_GetRangeKindName_RangeKindName
    End Function

    ''' <summary>
    ''' Creates a shape of the requested type and size at the origin of a slide in a new
    ''' presentation, copies it to the clipboard, and closes that presentation in the Finally block
    ''' whether or not the copy succeeded.
    ''' </summary>
    Public Sub CopyNewAutoShape(ByVal autoShapeType As Integer, ByVal width As Double, ByVal height As Double) Implements IFileEditor.CopyNewAutoShape
        Dim slide As Object = Nothing
        Dim shapes As Object = Nothing
        Dim newShape As Object = Nothing
        Try
            AddNewPresentaion()
            If mPptSlides.Count = 0 Then
                slide = mPptSlides.Add(1, 12)
            End If
            shapes = slide.Shapes
            newShape = shapes.AddShape(autoShapeType, 0, 0, width, height)
            newShape.Copy()
        Finally
            NAR(newShape)
            NAR(shapes)
            NAR(slide)
            ClosePresentation()
        End Try
    End Sub

    ''' <summary>
    ''' Stores the two ratios that getAutoShapeData copies into each record and ConvertAutoShapes
    ''' copies into InfoForConvert for AllCopy; calling it after a conversion does not change
    ''' records already built.
    ''' </summary>
    Public Sub SetAutoShapeSizeRatio(ByVal autoShapetype As Integer, ByVal widthValue As Double, ByVal heightValue As Double) Implements IFileEditor.SetAutoShapeSizeRatio
        mAutoShapeWidthRatio = widthValue
        mAutoShapeHeightRatio = heightValue
    End Sub

    ''' <summary>
    ''' Places the given shape on the clipboard through its own Copy method.
    ''' </summary>
    Public Sub CopyShape(ByRef autoShape As Object) Implements IFileEditor.CopyShape
        autoShape.Copy()
    End Sub

    ''' <summary>
    ''' Copies a shape together with an invisible padding rectangle so the copy carries a known
    ''' outer frame, then rewrites data's position and size to that frame with rotation cleared. The
    ''' bound from data is padded on every side, the rectangle is measured by pasting it into the
    ''' temporary diagram page, both shapes are selected in window 1 and copied as one selection,
    ''' and the rectangle is deleted afterwards.
    ''' </summary>
    Public Sub CopyShapeWithDummyRect(ByRef shape As Object, ByRef shapes As Object, ByVal data As AutoShapeData, ByVal info As InfoForConvert) Implements IFileEditor.CopyShapeWithDummyRect
        Dim selectShape As Object = Nothing
        Dim windows As Object = Nothing
        Dim window As Object = Nothing
        Dim selection As Object = Nothing
        Dim dummyRect As Object = Nothing

        Dim left As Double
        Dim top As Double
        Dim width As Double
        Dim height As Double

        Try
            data.GetBound(left, top, width, height)
            ' Pads each side by 10 units: a bound of left 50, top 40, width 100, height 60 becomes
            ' left 40, top 30, width 120, height 80.
            Dim correctValue As Double = 10.0
            left = left - correctValue
            top = top - correctValue
            width = width + (correctValue * 2)
            height = height + (correctValue * 2)

            ' The rectangle is created at the padded bound, then adjustRectByDummyRect may move
            ' and rescale left, top, width and height from how the paste came out, so the values
            ' written back to data below are the adjusted ones.
            dummyRect = addDummyRect(shapes, left, top, width, height)
            adjustRectByDummyRect(dummyRect, info, left, top, width, height)

            ' Hiding the fill, together with the transparent zero-weight outline set in
            ' addDummyRect, keeps the padding rectangle from showing in the copy.
            Dim fillFormat As Object = dummyRect.Fill
            Try
                fillFormat.Visible = False
            Finally
                NAR(fillFormat)
            End Try
            ' Select(True) replaces the current selection with the rectangle and Select(False)
            ' adds the shape to it, so the selection copied next holds exactly these two.
            dummyRect.Select(True)
            shape.Select(False)
            windows = mPptPresentation.Windows
            window = windows(1)
            selection = window.Selection
            selection.Copy()

            ' From here data describes the padded frame of the pair rather than the shape alone;
            ' PinX and PinY are the left and top edges of that frame.
            data.PinX = left
            data.PinY = top
            data.Width = width
            data.Height = height
            data.Rotation = 0.0F
        Finally
            NAR(window)
            NAR(windows)
            NAR(selection)
            ' The rectangle is deleted even when selecting or copying throws, so the slide keeps
            ' only the shapes it had before.
            If dummyRect IsNot Nothing Then
                dummyRect.Delete()
            End If
            NAR(dummyRect)
        End Try
    End Sub

    ''' <summary>
    ''' Adds an auto shape of type 1 at the given bound through the passed shape collection and
    ''' makes its outline fully transparent with weight 0; the caller owns the returned shape and
    ''' must delete it.
    ''' </summary>
    Private Function addDummyRect(ByRef xlsShapes As Object, ByVal left As Double, ByVal top As Double, ByVal width As Double, ByVal height As Double) As Object
        Dim shape As Object = Nothing
        Dim lineFormat As Object = Nothing
        shape = xlsShapes.AddShape(Microsoft.Office.Core.MsoAutoShapeType.msoShapeRectangle, left, top, width, height)
        lineFormat = shape.Line
        Try
            lineFormat.Transparency = 1
            lineFormat.Weight = 0
        Finally
            NAR(lineFormat)
        End Try
        Return shape
    End Function

    ''' <summary>
    ''' Measures how the padding rectangle comes out when pasted into the diagram document and
    ''' rescales the caller's bound to match. It swaps info.Page to the first page of
    ''' info.TempVisDoc, pastes, and compares the pasted item's frame with that of the last shape
    ''' left after ungrouping it. The gap between the two frames, scaled by requested size over
    ''' inner size, shifts left and top, and the outer size is scaled the same way; info.Page is
    ''' restored in the Finally block.
    ''' </summary>
    Private Sub adjustRectByDummyRect(ByRef objRect As Object, ByVal info As InfoForConvert, ByRef left As Double, ByRef top As Double, ByRef width As Double, ByRef height As Double)
        Dim avrLeft As Double
        Dim avrTop As Double
        Dim avrWidth As Double
        Dim avrHeight As Double
        Dim shpLeft As Double
        Dim shpTop As Double
        Dim shpWidth As Double
        Dim shpHeight As Double
        Dim rcLeft As Double
        Dim rcTop As Double
        Dim rcWidth As Double
        Dim rcHeight As Double
        Dim tmpPage As Microsoft.Office.Interop.Visio.Page
        tmpPage = info.Page

        ' A page is added before page 1 is deleted, and whichever page is item 1 afterwards
        ' becomes info.Page for the paste.
        info.TempVisDoc.Pages.Add()
        info.TempVisDoc.Pages.Item(1).Delete(0)
        info.Page = info.TempVisDoc.Pages.Item(1)

        Try
            Dim cntShp As Integer
            ' The count taken before pasting lets the check below accept the paste only when it
            ' produced exactly one new shape; otherwise the bound is returned unchanged.
            cntShp = info.Page.Shapes.Count
            objRect.Copy()
            info.Paste()
            If info.Page.Shapes.Count = cntShp + 1 Then
                Dim avrgRect As Microsoft.Office.Interop.Visio.Shape
                avrgRect = info.Page.Shapes.Item(info.Page.Shapes.Count)
                avrWidth = avrgRect.Cells("Width").ResultIU
                avrHeight = avrgRect.Cells("Height").ResultIU
                ' PinX and PinY give the centre in page units with Y growing upward, so half the
                ' size converts them to the left and top edges: a pin of (5, 4) with size 2 by 1
                ' gives left 4 and top 4.5.
                avrLeft = avrgRect.Cells("PinX").ResultIU - (avrWidth * 0.5)
                avrTop = avrgRect.Cells("PinY").ResultIU + (avrHeight * 0.5)
                Try
                    ' Ungrouping leaves the inner shape as the last item on the page; its frame is
                    ' the tight one the outer frame is compared with, and it is deleted once
                    ' measured.
                    avrgRect.Ungroup()
                    NAR(avrgRect)
                    avrgRect = info.Page.Shapes.Item(info.Page.Shapes.Count)
                    shpWidth = avrgRect.Cells("Width").ResultIU
                    shpHeight = avrgRect.Cells("Height").ResultIU
                    shpLeft = avrgRect.Cells("PinX").ResultIU - (shpWidth * 0.5)
                    shpTop = avrgRect.Cells("PinY").ResultIU + (shpHeight * 0.5)
                    avrgRect.Delete()
                    NAR(avrgRect)

                    ' Frame gaps in page units become slide units through the factor requested
                    ' size over inner size. Example: slide width 120 over inner width 1.2 gives
                    ' 100; an outer left 0.1 left of the inner left gives avrLeft − shpLeft =
                    ' −0.1, so left moves by −10, and an outer width of 1.4 becomes 140. Top
                    ' subtracts because page Y grows upward while slide top grows downward.
                    left = left + ((avrLeft - shpLeft) * (width / shpWidth))
                    top = top - ((avrTop - shpTop) * (height / shpHeight))
                    width = avrWidth * (width / shpWidth)
                    height = avrHeight * (height / shpHeight)
                Catch ex As Exception
                    Return
                End Try
            End If
        Finally
            info.Page = tmpPage
        End Try
    End Sub

    ''' <summary>
    ''' Reads and converts every shape on the named slide, updating waitingForm and returning
    ''' Nothing as soon as the user cancels. The first pass builds one record per shape; in AllCopy
    ''' mode it also tries each shape in a growing slide selection, tracking which fit and the
    ''' smallest left and top. With more than one record AllCopy ends there, either copying the
    ''' selectable shapes as one clipboard selection or converting a lone selectable shape through
    ''' the image path; otherwise a second pass calls convertProc per record, logging failures on
    ''' that record instead of stopping.
    ''' </summary>
    Public Function ConvertAutoShapes(ByVal slideName As String, ByVal waitingForm As WaitingForm, ByVal info As InfoForConvert) As AutoShapeDatas Implements IFileEditor.ConvertAutoShapes
        Dim slide As Object = Nothing
        Dim ptShapes As Object = Nothing
        Dim slideNum As Integer
        Dim ptShape As Object = Nothing
        Dim datas As New AutoShapeDatas
        Dim data As AutoShapeData
        Dim selectData As AutoShapeData
        Dim shapeCount As Integer
        Dim delArray As New ArrayList
        Dim allCopyArray As New ArrayList
        Dim allCopyIndex As Integer
        Dim selectIndex As Integer
        Dim minLeft As Double = Double.MaxValue
        Dim minTop As Double = Double.MaxValue
        Dim delShape As Object = Nothing
        selectData = Nothing
        selectIndex = -1
        allCopyIndex = -1

        Try
            ' Any failure parsing the label or fetching the slide is rethrown as a message naming
            ' the label, so a non-numeric label and an out-of-range number surface the same way.
            Try
                slideNum = getSlideNoFromSlideName(slideName)
                slide = mPptSlides.Item(slideNum)
            Catch
                Throw New Exception(String.Format(My.Resources.PowerPointFileEditor_GetAutoShapeDatas_ErrNotFoundSlide, slideName))
            End Try
            slide.Select()
            ptShapes = slide.Shapes
            shapeCount = ptShapes.Count
            waitingForm.lblText.Text = My.Resources.PowerPointFileEditor_ConvertAutoShapes_WaitForGetData
            ' The maximum is the shape count before any marker is added; the marker is skipped
            ' before the bar steps, so each pass ends exactly at this maximum.
            waitingForm.ProgressBar1.Maximum = shapeCount
            waitingForm.ProgressBar1.Value = 0

            ' AllCopy adds a zero-size marker shape and finds its index by scanning from the end
            ' for its name. That index seeds allCopyArray, so every later selection test includes
            ' it, and both passes skip the marker by name.
            If info.ConvertMode = InfoForConvert.eConvertMode.AllCopy Then
                Dim objShape As Object = Nothing
                delShape = ptShapes.AddShape(Microsoft.Office.Core.MsoAutoShapeType.msoShapeRectangle, 0, 0, 0, 0)
                shapeCount = shapeCount + 1
                ' Scanning downward from the new count reaches an appended shape first;
                ' allCopyIndex stays -1 if no name matches.
                For i As Integer = shapeCount To 1 Step -1
                    Try
                        objShape = ptShapes(i)
                        If delShape.Name = objShape.Name Then
                            allCopyIndex = i
                            Exit For
                        End If
                    Finally
                        NAR(objShape)
                    End Try
                Next
                Try
                    objShape = ptShapes(allCopyIndex)
                    allCopyArray.Add(allCopyIndex)
                Finally
                    NAR(objShape)
                End Try
            End If

            ' Records are appended in shape-index order, and the second pass looks up record iShp1
            ' − 1 for shape iShp1.
            For iShp As Integer = 1 To shapeCount
                ptShape = ptShapes.Item(iShp)
                Try
                    If delShape IsNot Nothing AndAlso ptShape.Name = delShape.Name Then
                        Continue For
                    End If

                    data = New AutoShapeData
                    mLogs = data.ConvertLogs
                    getAutoShapeData(ptShape, data, info)
                    datas.Add(data)

                    ' Each shape is tested by selecting it together with everything accepted so
                    ' far. A shape that cannot join, or an OLE control on the newer versions, goes
                    ' to delArray and sets info.ErrAllSelect, while each accepted shape can lower
                    ' minLeft and minTop.
                    If info.ConvertMode = InfoForConvert.eConvertMode.AllCopy Then
                        If checkSelectShape(data, iShp, allCopyArray, delArray, ptShapes) Then
                            If data.PinX < minLeft Then
                                minLeft = data.PinX
                            End If
                            If data.PinY < minTop Then
                                minTop = data.PinY
                            End If
                            selectData = data
                            selectIndex = iShp
                        Else
                            info.ErrAllSelect = True
                        End If
                    End If

                    ' DoEvents lets the form repaint and lets the user set its Cancel flag between
                    ' shapes; the Finally blocks still pass the slide objects to NAR when the
                    ' method returns Nothing.
                    waitingForm.ProgressBar1.Value += 1
                    waitingForm.Refresh()
                    Application.DoEvents()
                    If waitingForm.Cancel Then
                        Return Nothing
                    End If
                Finally
                    NAR(ptShape)
                End Try
            Next

            ' With zero or one record the mode becomes ToImage for the rest of the run and the
            ' second pass converts as usual. With more records the marker index moves from the
            ' selection list to the delete list, and the outcome depends on how many real shapes
            ' stayed selectable.
            If info.ConvertMode = InfoForConvert.eConvertMode.AllCopy Then
                If datas.Count <= 1 Then
                    info.ConvertMode = InfoForConvert.eConvertMode.ToImage
                Else
                    allCopyArray.Remove(allCopyIndex)
                    delArray.Add(allCopyIndex)
                    ' One selectable shape is converted through the image path with ToImage set
                    ' only for that call and AllCopy restored even if convertProc throws. With
                    ' more than one, allCopy deletes the rejected shapes and the marker and copies
                    ' all remaining shapes, and info receives the count, the smallest left and
                    ' top, and the size ratios. With none selectable nothing is copied.
                    Select Case allCopyArray.Count
                        Case 1
                            Dim shape As Object = Nothing
                            shape = ptShapes.Item(selectIndex)
                            Try
                                info.ConvertMode = InfoForConvert.eConvertMode.ToImage
                                selectData.convertProc(selectData, Nothing, info, shape, ptShapes)
                            Finally
                                info.ConvertMode = InfoForConvert.eConvertMode.AllCopy
                                NAR(shape)
                            End Try
                        Case Is > 1
                            allCopy(allCopyArray, delArray, ptShapes)
                            ' allCopy has refilled allCopyArray with every index left on the
                            ' slide, so this counts the shapes remaining after deletion rather
                            ' than those first accepted.
                            info.SelectCount = allCopyArray.Count

                            info.Left = minLeft
                            info.Top = minTop
                            info.HeightRatio = mAutoShapeHeightRatio
                            info.WidthRatio = mAutoShapeWidthRatio
                    End Select
                    Return datas
                End If
            End If

            ' Second pass, reached for modes other than AllCopy and for an AllCopy run that fell
            ' back to ToImage.
            waitingForm.lblText.Text = My.Resources.PowerPointFileEditor_ConvertAutoShapes_WaitForConvert
            waitingForm.ProgressBar1.Value = 0
            For iShp1 As Integer = 1 To shapeCount
                ptShape = ptShapes.Item(iShp1)
                Try
                    If delShape IsNot Nothing AndAlso ptShape.Name = delShape.Name Then
                        Continue For
                    End If
                    data = datas.Item(iShp1 - 1)
                    ' A failing convertProc is logged as an error on that record and the loop
                    ' moves on, so one bad shape does not stop the slide.
                    Try
                        data.convertProc(data, Nothing, info, ptShape, ptShapes)
                    Catch ex As Exception
                        Dim log As New ConvertLog
                        log.Message = My.Resources.PowerPointFileEditor_ConvertAutoShapes_ErrConvert
                        log.Exception = ex
                        log.Kind = ConvertLog.LogKings._Error
                        data.ConvertLogs.Add(log)
                    End Try

                    waitingForm.ProgressBar1.Value += 1
                    waitingForm.Refresh()
                    Application.DoEvents()
                    If waitingForm.Cancel Then
                        Return Nothing
                    End If
                Finally
                    NAR(ptShape)
                End Try
            Next
        Finally
            If delShape IsNot Nothing Then
                NAR(delShape)
            End If
            NAR(ptShapes)
            NAR(slide)
        End Try

        ' Reached only after the second pass; an AllCopy run with more than one record has already
        ' returned.
        Return datas
    End Function

    ''' <summary>
    ''' Deletes the listed shapes in one range operation, then selects every shape still on the
    ''' slide and copies that selection from window 1. selList is cleared and refilled with 1 to
    ''' shapes.Count, so on return it holds the indices of all remaining shapes, which the caller
    ''' reads as the selection count.
    ''' </summary>
    Private Sub allCopy(ByVal selList As ArrayList, ByVal delList As ArrayList, ByVal shapes As Object)
        Dim i As Integer
        Dim delRange As Object() = Nothing
        Dim selRange As Object() = Nothing
        Dim wins As Object = Nothing
        Dim win As Object = Nothing
        Dim sel As Object = Nothing
        Dim range As Object = Nothing

        If delList.Count > 0 Then
            ' Deleting them as one range means every index in delList refers to the slide as it
            ' was before any deletion.
            ReDim Preserve delRange(delList.Count - 1)
            delList.CopyTo(delRange)

            Try
                range = shapes.Range(delRange)
                range.Delete()
            Finally
                NAR(range)
            End Try
        End If
        selList.Clear()
        ' After deletion the remaining shapes are numbered from 1, so 1 to Count covers every
        ' shape left on the slide.
        For i = 1 To shapes.Count
            selList.Add(i)
        Next
        If selList.Count > 0 Then
            ReDim Preserve selRange(selList.Count - 1)
            selList.CopyTo(selRange)

            Try
                range = shapes.Range(selRange)
                range.Select()

                wins = mPptPresentation.Windows
                win = wins(1)
                sel = win.Selection

                sel.Copy()
            Finally
                NAR(sel)
                NAR(range)
                NAR(win)
                NAR(wins)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Tries to add index to the set of shapes that can be selected together and returns whether it
    ''' fit. On "12.0", "14.0" and "15.0" an OLE control object is rejected straight away. Otherwise
    ''' the index is appended to aryList and the whole list is selected as one range; if that
    ''' throws, the index is removed again and added to delList, so each index ends up in exactly
    ''' one of the two lists.
    ''' </summary>
    Private Function checkSelectShape(ByVal data As AutoShapeData, _
                                      ByVal index As Integer, _
                                      ByVal aryList As ArrayList, _
                                      ByVal delList As ArrayList, _
                                      ByVal xlsShapes As Object) As Boolean
        Dim shpRange As Object = Nothing
        Dim idx As Object() = Nothing

        checkSelectShape = False
        Try
            Select Case mPowerPointVersion
                Case "12.0", "14.0", "15.0"
                    If data.Type = MsoShapeType.msoOLEControlObject Then
                        delList.Add(index)
                        Return checkSelectShape
                    End If
            End Select
            ' Selecting the whole list, not just this shape, checks that it can be selected
            ' alongside everything accepted before it.
            aryList.Add(index)
            ReDim Preserve idx(aryList.Count - 1)
            aryList.CopyTo(idx)

            Try
                shpRange = xlsShapes.Range(idx)
                shpRange.Select()

                checkSelectShape = True
            Catch
                aryList.Remove(index)
                delList.Add(index)
            Finally
                NAR(shpRange)
            End Try
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Copies the shape's basic properties into data, then fills the sub-records its type calls
    ''' for: text, placeholder, line and fill for auto shapes, callouts, placeholders and text
    ''' boxes; line only for lines and freeforms; one recursive record per member for groups;
    ''' placeholder data for embedded OLE objects. Any exception is caught and logged on data,
    ''' keeping whatever was filled before it.
    ''' </summary>
    Private Sub getAutoShapeData(ByRef pptShape As Object, ByVal data As AutoShapeData, ByVal info As InfoForConvert)
        Dim pptGroups As Object
        Dim groupData As AutoShapeData
        Dim pptGroup As Object
        Dim i As Integer

        Try
            data.Name = pptShape.Name
            data.Type = pptShape.Type
            data.AutoShapeType = pptShape.AutoShapeType
            data.Width = pptShape.Width
            data.Height = pptShape.Height
            ' PinX and PinY hold the slide's left and top edges here, not a centre;
            ' CopyShapeWithDummyRect and the AllCopy minimum tracking treat them the same way.
            data.PinX = pptShape.Left
            data.PinY = pptShape.Top
            data.Rotation = pptShape.Rotation
            data.Connector = pptShape.Connector
            data.HorizontalFlip = pptShape.HorizontalFlip
            data.VerticalFlip = pptShape.VerticalFlip
            data.WidthRatio = mAutoShapeWidthRatio
            data.HeightRatio = mAutoShapeHeightRatio

            ' Connector end data is read for any shape flagged as a connector, before the type
            ' switch, and such shapes get no text data below.
            If data.Connector Then
                data.ConnectorData = getConnectorData(pptShape)
            End If

            Select Case data.Type
                Case MsoShapeType.msoAutoShape, MsoShapeType.msoCallout, _
                     MsoShapeType.msoPlaceFolder, MsoShapeType.msoTextBox

                    If Not data.Connector Then
                        data.TextData = getTextData(pptShape, info)
                    End If
                    If data.Type = MsoShapeType.msoPlaceFolder Then
                        data.PlaceHolderData = getPlaceHolderData(pptShape)
                    End If
                    ' Line and fill are read when there is no placeholder data, on "11.0" when
                    ' AutoShapeType is not -2, or on "12.0", "14.0" and "15.0" when the
                    ' placeholder contains an auto shape. Example: a placeholder holding a picture
                    ' on "14.0" gets neither, while a plain auto shape always gets both.
                    If data.PlaceHolderData Is Nothing OrElse _
                       (mPowerPointVersion = "11.0" AndAlso data.AutoShapeType <> -2) OrElse _
                       ((mPowerPointVersion = "12.0" OrElse mPowerPointVersion = "14.0" OrElse mPowerPointVersion = "15.0") AndAlso _
                        data.PlaceHolderData.ContainedType = MsoShapeType.msoAutoShape) Then
                        data.LineData = getLineData(pptShape)
                        data.FillData = getFillData(pptShape)
                    End If
                    ' Adjustment values and the handles derived from them are read for callouts
                    ' and for auto shape types 105 to 108.
                    If data.Type = MsoShapeType.msoCallout OrElse _
                       (data.AutoShapeType >= 105 And data.AutoShapeType <= 108) Then
                        data.AdjustmentsData = getAdjustmentsData(pptShape)
                        data.CalloutControlHandles = getCalloutControlHandles(data)
                    End If
                Case MsoShapeType.msoLine, MsoShapeType.msoFreeform
                    data.LineData = getLineData(pptShape)
                ' Each member gets its own record through this same method, so nested groups
                ' recurse to any depth and a member's failure is logged on that member's record
                ' only.
                Case MsoShapeType.msoGroup
                    pptGroups = pptShape.GroupItems
                    Try
                        For i = 1 To pptGroups.Count
                            groupData = New AutoShapeData
                            pptGroup = pptGroups.Item(i)
                            Try
                                getAutoShapeData(pptGroup, groupData, info)
                                data.GroupItems.Add(groupData)
                            Finally
                                NAR(pptGroup)
                            End Try
                        Next
                    Finally
                        NAR(pptGroups)
                    End Try
                Case MsoShapeType.msoEmbeddedOLEObject
                    'PhotoShop(psd)の場合タイプが取得できないのでずれる事がある。
                    Try
                        ' The attempt falls back to Nothing on failure, so an embedded object that
                        ' is not a placeholder still yields a record with its basic properties.
                        data.PlaceHolderData = getPlaceHolderData(pptShape)
                    Catch ex As Exception
                        data.PlaceHolderData = Nothing
                    End Try
                ' These types are listed so they keep only the basic properties, with no
                ' sub-record.
                Case MsoShapeType.msoChart, MsoShapeType.msoComment, MsoShapeType.msoFormControl, _
                     MsoShapeType.msoLinkedOLEObject, MsoShapeType.msoLinkedPicture, MsoShapeType.msoOLEControlObject, _
                     MsoShapeType.msoPicture, MsoShapeType.msoTextEffect, MsoShapeType.msoMedia
            End Select
        Catch ex As Exception
            Dim log As New ConvertLog
            log.Message = My.Resources.PowerPointFileEditor_getAutoShapeData_ErrCommon
            log.Exception = ex
            log.Kind = ConvertLog.LogKings._Error
            data.ConvertLogs.Add(log)
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when the shape has no text frame or the frame has no text; otherwise builds
    ''' a TextData with alignment, margins, orientation, the text and one character record per
    ''' position. Versions "12.0", "14.0" and "15.0" use TextFrame2 and the Mso paragraph alignment,
    ''' others TextFrame and the pp alignment.
    ''' </summary>
    Private Function getTextData(ByRef pptShape As Object, ByVal info As InfoForConvert) As TextData
        Dim textFrame As Object = Nothing
        Dim textRange As Object = Nothing
        Dim character As CharactersData
        Dim hAlign As Integer = 0
        Dim vAlign As Integer = 0
        Dim paragraphs As Object = Nothing
        Dim paragraphAlign As Object = Nothing
        Dim cntCrLf As Integer
        Dim pptParaAlign As Integer = 0

        getTextData = Nothing
        Try
            If pptShape.HasTextFrame <> 0 Then
                textFrame = pptShape.TextFrame
                NAR(textFrame)

                Select Case mPowerPointVersion
                    Case "12.0", "14.0", "15.0"
                        'Excel2010から新しいTextFrameが追加されているため、こちらを優先的に指定
                        textFrame = pptShape.TextFrame2

                    Case Else
                        'Excel2007以前
                        textFrame = pptShape.TextFrame
                End Select
                If textFrame.HasText <> 0 Then
                    textRange = textFrame.TextRange
                    getTextData = New TextData

                    hAlign = convertHAlign(textFrame.HorizontalAnchor)
                    vAlign = convertVAlign(textFrame.VerticalAnchor)

                    Try
                        ' Only the first paragraph's alignment is read, so later paragraphs with
                        ' other alignments do not affect the result.
                        paragraphs = textRange.Paragraphs(1)
                        paragraphAlign = paragraphs.paragraphFormat
                        Select Case mPowerPointVersion
                            Case "12.0", "14.0", "15.0"
                                pptParaAlign = convertMsoParaAlignToHAlign(paragraphAlign.Alignment)
                            Case Else
                                pptParaAlign = convertParaAlignToHAlign(paragraphAlign.Alignment)
                        End Select
                    Finally
                        NAR(paragraphs)
                        NAR(paragraphAlign)
                    End Try
                    ' When checkCorrectTextDistribute returns True, paragraph value 5 is kept even
                    ' over anchor value 2; otherwise anchor 2 wins and paragraph 5 becomes 3.
                    ' Example: anchor 2 with paragraph 5 gives 5 on "14.0", but 2 for an "11.0"
                    ' auto shape outside types 105 to 108.
                    If checkCorrectTextDistribute(pptShape) Then
                        If hAlign = TextData.oacHAlign.oacHAlignCenter Then
                            If pptParaAlign = TextData.oacHAlign.oacHAlignDistributed Then
                                getTextData.HorizontalAlignment = pptParaAlign
                            Else
                                getTextData.HorizontalAlignment = hAlign
                            End If
                        Else
                            getTextData.HorizontalAlignment = pptParaAlign
                        End If
                    Else
                        If hAlign = TextData.oacHAlign.oacHAlignCenter Then
                            getTextData.HorizontalAlignment = hAlign
                        Else
                            If pptParaAlign = TextData.oacHAlign.oacHAlignDistributed Then
                                pptParaAlign = TextData.oacHAlign.oacHAlignLeft
                            End If
                            getTextData.HorizontalAlignment = pptParaAlign
                        End If
                    End If
                    getTextData.MarginBottom = textFrame.MarginBottom
                    getTextData.MarginLeft = textFrame.MarginLeft
                    getTextData.MarginRight = textFrame.MarginRight
                    getTextData.MarginTop = textFrame.MarginTop
                    getTextData.Orientation = textFrame.Orientation
                    getTextData.VerticalAlignment = convertVAlign(textFrame.VerticalAnchor)
                    getTextData.Text = textRange.Text

                    Select Case mPowerPointVersion
                        Case "12.0", "14.0", "15.0"
                            ' For upward-oriented text on these versions, top and bottom and left
                            ' and right alignments are swapped.
                            Select Case getTextData.Orientation
                                Case TextData.MsoTextOrientation.msoTextOrientationUpward
                                    changeHVAlignLeft(getTextData)
                            End Select
                    End Select

                    ' One character record per position, plus a second record for each position
                    ' isCrlf reports, taken after cntCrLf is raised. The counter shifts later
                    ' positions: with a break at position 3, characters 1 to 3 get positions 1 to
                    ' 3, the extra record gets 4, and character 4 gets 5.
                    cntCrLf = 0
                    For i As Integer = 1 To textRange.Length
                        character = getCharacterData(textRange, i, cntCrLf)
                        getTextData.Characters.Add(character)

                        If isCrlf(textRange, i) Then
                            cntCrLf += 1

                            character = getCharacterData(textRange, i, cntCrLf)
                            getTextData.Characters.Add(character)
                        End If
                    Next

                    'PowerPoint2007の場合ソフト改行の判定が上手くいかない場合がある
                    Select Case mPowerPointVersion
                        Case "12.0", "14.0", "15.0"
                            ' Carriage returns and vertical tabs in the stored text both become
                            ' line feeds, so every break in Text is one line-feed character here;
                            ' the character positions computed above are not changed by this.
                            getTextData.Text = getTextData.Text.Replace(Char.ConvertFromUtf32(&HD), Char.ConvertFromUtf32(&HA))
                            getTextData.Text = getTextData.Text.Replace(Char.ConvertFromUtf32(&HB), Char.ConvertFromUtf32(&HA))
                    End Select

                End If
            End If
        Finally
            NAR(textRange)
            NAR(textFrame)
        End Try
    End Function

    ''' <summary>
    ''' Copies the shape's text range to the clipboard only on "12.0", "14.0" and "15.0"; on other
    ''' versions the clipboard is left as it was.
    ''' </summary>
    Public Sub CopyText(ByRef objShapes As Object, ByRef objShape As Object, ByVal data As AutoShapeData) Implements IFileEditor.CopyText
        Dim textFrame As Object = Nothing
        Dim textRange As Object = Nothing

        Try
            Select Case mPowerPointVersion
                Case "12.0", "14.0", "15.0"
                    textFrame = objShape.TextFrame2
                    textRange = textFrame.TextRange
                    textRange.Copy()
            End Select
        Finally
            NAR(textRange)
            NAR(textFrame)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True for every shape on "12.0", "14.0" and "15.0"; on other versions only for
    ''' placeholders, text boxes, callouts and auto shape types 105 to 108. getTextData uses it to
    ''' decide whether paragraph value 5 may stand.
    ''' </summary>
    Private Function checkCorrectTextDistribute(ByVal pptShape As Object) As Boolean
        Select Case mPowerPointVersion
            Case "12.0", "14.0", "15.0"
                Return True
        End Select

        If pptShape.Type = MsoShapeType.msoPlaceFolder OrElse _
           pptShape.Type = MsoShapeType.msoTextBox OrElse _
           pptShape.type = MsoShapeType.msoCallout Then
            Return True
        End If

        If pptShape.type = MsoShapeType.msoAutoShape AndAlso _
           pptShape.AutoShapeType >= 105 AndAlso _
           pptShape.AutoShapeType <= 108 Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Builds the record for the character at pos, with positions offset by cntCrLf and EndPos one
    ''' past BeginPos. Colour, strike-through and underline style come from the font fill and
    ''' UnderlineStyle on "12.0", "14.0" and "15.0"; elsewhere from Color and the Boolean Underline,
    ''' which can only give none or single.
    ''' </summary>
    Private Function getCharacterData(ByRef textRange As Object, ByVal pos As Integer, ByVal cntCrLf As Integer) As CharactersData
        Dim character As Object = Nothing
        Dim fillFormat As Object = Nothing
        Dim foreColor As Object = Nothing
        Dim font As Object = Nothing
        Dim charData As CharactersData = Nothing
        Dim fntData As FontData = Nothing

        Try
            character = textRange.Characters(pos, 1)
            font = character.Font
            charData = New CharactersData
            fntData = New FontData
            charData.BeginPos = pos + cntCrLf
            charData.EndPos = pos + cntCrLf + 1
            charData.FontData = fntData

            fntData.Bold = font.Bold
            fntData.Italic = font.Italic

            fntData.Name = font.NameAscii
            fntData.NameFarEast = font.NameFarEast
            fntData.Size = font.Size
            ' Subscript and superscript are copied only when non-zero, so zero leaves FontData's
            ' own value in place.
            If font.SubScript <> 0 Then
                fntData.Subscript = font.Subscript
            End If
            If font.Superscript <> 0 Then
                fntData.Superscript = font.Superscript
            End If

            Select Case mPowerPointVersion
                Case "12.0", "14.0", "15.0"
                    fillFormat = font.Fill
                    foreColor = fillFormat.ForeColor
                    fntData.Color = foreColor.RGB
                    fntData.Strikethrough = font.StrikeThrough
                    fntData.DoubleStrikethrough = font.DoubleStrikeThrough

                    fntData.Underline = convertUnderline(font.UnderlineStyle)
                Case Else
                    foreColor = font.Color
                    fntData.Color = foreColor.RGB

                    If font.Underline = False Then
                        fntData.Underline = FontData.oacTextUnderline.oacNoUnderline
                    Else
                        fntData.Underline = FontData.oacTextUnderline.oacUnderlineSingleLine
                    End If
            End Select
        Finally
            NAR(foreColor)
            NAR(fillFormat)
            NAR(font)
            NAR(character)
        End Try
        Return charData
    End Function

    ''' <summary>
    ''' Compares the one-character range's text with Environment.NewLine; getTextData adds an extra
    ''' character record whenever this returns True.
    ''' </summary>
    Private Function isCrlf(ByRef textRange As Object, ByVal pos As Integer) As Boolean
        Dim text As String
        Dim character As Object = Nothing
        isCrlf = False
        Try
            character = textRange.Characters(pos, 1)
            text = character.Text

            If text = Environment.NewLine Then
                isCrlf = True
            End If
        Finally
            NAR(character)
        End Try
    End Function

    ''' <summary>
    ''' Copies arrowheads, dash, colour, pattern, style, transparency, visibility and weight from
    ''' the shape's line; a failure propagates to getAutoShapeData, which logs it and never assigns
    ''' LineData.
    ''' </summary>
    Private Function getLineData(ByRef pptShape As Object) As LineData
        getLineData = New LineData
        Dim lineFormat As Object = Nothing
        Dim foreColor As Object = Nothing
        Try
            lineFormat = pptShape.Line
            foreColor = lineFormat.ForeColor

            With getLineData
                .BeginArrowheadLength = lineFormat.BeginArrowheadLength
                .BeginArrowheadStyle = lineFormat.BeginArrowheadStyle
                .BeginArrowheadWidth = lineFormat.BeginArrowheadWidth
                .EndArrowheadLength = lineFormat.EndArrowheadLength
                .EndArrowheadStyle = lineFormat.EndArrowheadStyle
                .EndArrowheadWidth = lineFormat.EndArrowheadWidth
                .DashStyle = lineFormat.DashStyle
                .ForeColorRGB = foreColor.RGB
                .Pattern = lineFormat.Pattern
                .Style = lineFormat.Style
                .Transparency = lineFormat.Transparency
                .Visible = lineFormat.Visible
                .Weight = lineFormat.Weight
            End With
        Finally
            NAR(foreColor)
            NAR(lineFormat)
        End Try
    End Function

    ''' <summary>
    ''' Reads only colour, transparency, fill type and visibility; as with getLineData, a failure
    ''' means FillData is never assigned on the record.
    ''' </summary>
    Private Function getFillData(ByRef pptShape As Object) As FillData
        getFillData = New FillData
        Dim fillFormat As Object = Nothing
        Dim foreColor As Object = Nothing

        Try
            fillFormat = pptShape.Fill
            foreColor = fillFormat.ForeColor

            With getFillData
                .ForeColorRGB = foreColor.RGB
                .Transparency = fillFormat.Transparency
                .Type = fillFormat.Type
                .Visible = fillFormat.Visible
            End With
        Finally
            NAR(foreColor)
            NAR(fillFormat)
        End Try
    End Function

    ''' <summary>
    ''' The shape at each end is looked up only when that end is connected; the stored values are
    ''' shape names on the same slide, like the Name kept on other records.
    ''' </summary>
    Private Function getConnectorData(ByRef pptShape As Object) As ConnectorData
        getConnectorData = New ConnectorData
        Dim objConnectorFormat As Object = Nothing
        Dim bConnectedShape As Object = Nothing
        Dim eConnectedShape As Object = Nothing
        Try
            objConnectorFormat = pptShape.ConnectorFormat
            getConnectorData.BeginConnected = objConnectorFormat.BeginConnected
            If getConnectorData.BeginConnected Then
                bConnectedShape = objConnectorFormat.BeginConnectedShape
                getConnectorData.BeginConnectedShapeName = bConnectedShape.Name
            End If
            getConnectorData.EndConnected = objConnectorFormat.EndConnected
            If getConnectorData.EndConnected Then
                eConnectedShape = objConnectorFormat.EndConnectedShape
                getConnectorData.EndConnectedShapeName = eConnectedShape.Name
            End If
            getConnectorData.Type = objConnectorFormat.Type
        Finally
            NAR(bConnectedShape)
            NAR(eConnectedShape)
            NAR(objConnectorFormat)
        End Try
    End Function

    ''' <summary>
    ''' On "11.0" HasDiagram comes straight from the shape; on other versions ContainedType is read
    ''' too, and HasDiagram is True only when the placeholder contains SmartArt. ContainedType is
    ''' what the line and fill test in getAutoShapeData checks.
    ''' </summary>
    Private Function getPlaceHolderData(ByRef pptShape As Object) As PlaceHolderData
        getPlaceHolderData = New PlaceHolderData
        Dim objPHFormat As Object = Nothing

        Try
            objPHFormat = pptShape.PlaceholderFormat

            Select Case mPowerPointVersion
                Case "11.0"
                    getPlaceHolderData.HasDiagram = pptShape.HasDiagram
                    getPlaceHolderData.Type = objPHFormat.Type
                Case Else
                    getPlaceHolderData.Type = objPHFormat.Type
                    getPlaceHolderData.ContainedType = objPHFormat.ContainedType
                    If getPlaceHolderData.ContainedType = MsoShapeType.msoSmartArt Then
                        getPlaceHolderData.HasDiagram = True
                    Else
                        getPlaceHolderData.HasDiagram = False
                    End If
            End Select
        Finally
            NAR(objPHFormat)
        End Try
    End Function

    ''' <summary>
    ''' Reads up to eight adjustment values, stopping at the first index that throws, and sets Count
    ''' to the number read. Example: three adjustments read items 1 to 3, fail at 4 and give Count
    ''' 3; with eight the loop ends with i at 9 and Count 8.
    ''' </summary>
    Private Function getAdjustmentsData(ByVal pptShape As Object) As AdjustmentsData
        getAdjustmentsData = New AdjustmentsData
        Dim pptAdjustments As Object
        Dim i As Integer

        pptAdjustments = Nothing
        Try
            pptAdjustments = pptShape.Adjustments
            For i = 1 To 8
                Try
                    getAdjustmentsData.Item(i) = pptAdjustments.Item(i)
                Catch
                    Exit For
                End Try
            Next
            getAdjustmentsData.Count = i - 1
        Finally
            NAR(pptAdjustments)
        End Try
    End Function

    ''' <summary>
    ''' Turns adjustment values into handle points. On "11.0" an even count of at least two is
    ''' paired from the end backwards. Elsewhere a count of 3 is treated as 2 and an even count is
    ''' paired from the start: callouts take Y from the first and X from the second of each pair,
    ''' other types take X then Y, each plus 0.5.
    ''' </summary>
    Private Function getCalloutControlHandles(ByVal data As AutoShapeData) As CalloutControlHandles
        getCalloutControlHandles = New CalloutControlHandles
        Select Case mPowerPointVersion
            Case "11.0"
                If data.AdjustmentsData.Count >= 2 AndAlso _
                   data.AdjustmentsData.Count Mod 2 = 0 Then
                    ' Example: four values on "11.0" give handles (item 3, item 4) then (item 1,
                    ' item 2).
                    For i As Integer = data.AdjustmentsData.Count To 1 Step -2
                        Dim handle As New CalloutControlHandle
                        handle.X = data.AdjustmentsData.Item(i - 1)
                        handle.Y = data.AdjustmentsData.Item(i)
                        getCalloutControlHandles.Add(handle)
                    Next
                End If
            Case Else
                Dim cnt As Integer
                ' Three values keep only the first pair; any other odd count, or fewer than two,
                ' gives no handles.
                If data.AdjustmentsData.Count = 3 Then
                    cnt = 2
                Else
                    cnt = data.AdjustmentsData.Count
                End If
                If cnt >= 2 AndAlso cnt Mod 2 = 0 Then
                    If data.Type = MsoShapeType.msoCallout Then
                        For i As Integer = 1 To cnt - 1 Step 2
                            Dim handle As New CalloutControlHandle
                            handle.X = data.AdjustmentsData.Item(i + 1)
                            handle.Y = data.AdjustmentsData.Item(i)
                            getCalloutControlHandles.Add(handle)
                        Next
                    Else
                        For i As Integer = 1 To cnt - 1 Step 2
                            Dim handle As New CalloutControlHandle
                            ' Example: values 0.1 and −0.2 on a non-callout give a handle at (0.6,
                            ' 0.3).
                            handle.X = data.AdjustmentsData.Item(i) + 0.5
                            handle.Y = data.AdjustmentsData.Item(i + 1) + 0.5
                            getCalloutControlHandles.Add(handle)
                        Next
                    End If
                End If
        End Select
    End Function

    ''' <summary>
    ''' Inverse of GetSlideNames: removes the kind name and the space after it and converts the rest
    ''' with CInt, so the label for slide 3 gives 3; a label that does not reduce to a number
    ''' throws.
    ''' </summary>
    Private Function getSlideNoFromSlideName(ByVal slideName As String) As Integer
        Try
            getSlideNoFromSlideName = CInt(slideName.Replace(My.Resources.PowerPointFileEditor_GetRangeKindName_RangeKindName & " ", ""))
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Labels are the kind name, a space and the 1-based slide number, in slide order; Nothing when
    ''' no slides collection is loaded, and an empty array for a presentation without slides.
    ''' </summary>
    Public Function GetSlideNames() As String()
        If mPptSlides Is Nothing Then
            Return Nothing
        End If

        Dim retValue(mPptSlides.Count - 1) As String

        For i As Integer = 1 To mPptSlides.Count
            retValue(i - 1) = My.Resources.PowerPointFileEditor_GetRangeKindName_RangeKindName & " " & i
        Next

        Return retValue
    End Function

    ''' <summary>
    ''' Any anchor other than the three declared in msoHorizontalAnchor becomes oacHAlignOther.
    ''' </summary>
    Private Function convertHAlign(ByVal hAlign As PowerPointFileEditor.msoHorizontalAnchor) As TextData.oacHAlign
        Select Case hAlign
            Case msoHorizontalAnchor.msoAnchorCenter
                Return TextData.oacHAlign.oacHAlignCenter
            Case msoHorizontalAnchor.msoAnchorNone
                Return TextData.oacHAlign.oacHAlignNone
            Case msoHorizontalAnchor.msoHorizontalAnchorMixed
                Return TextData.oacHAlign.oacHAlignMixed
            Case Else
                Return TextData.oacHAlign.oacHAlignOther
        End Select
    End Function

    ''' <summary>
    ''' The six declared anchors map one to one; unknown values become oacVAlignOther.
    ''' </summary>
    Private Function convertVAlign(ByVal vAlign As PowerPointFileEditor.msoVerticalAnchor) As TextData.oacVAlign
        Select Case vAlign
            Case msoVerticalAnchor.msoAnchorBottom
                Return TextData.oacVAlign.oacVAlignBottom
            Case msoVerticalAnchor.msoAnchorMiddle
                Return TextData.oacVAlign.oacVAlignCenter
            Case msoVerticalAnchor.msoAnchorTop
                Return TextData.oacVAlign.oacVAlignTop
            Case msoVerticalAnchor.msoAnchorBottomBaseLine
                Return TextData.oacVAlign.oacVAlignBottomBaseLine
            Case msoVerticalAnchor.msoAnchorTopBaseline
                Return TextData.oacVAlign.oacVAlignTopBaseline
            Case msoVerticalAnchor.msoVerticalAnchorMixed
                Return TextData.oacVAlign.oacVAlignMixed
            Case Else
                Return TextData.oacVAlign.oacVAlignOther
        End Select
    End Function

    ''' <summary>
    ''' Called only on "12.0", "14.0" and "15.0", where UnderlineStyle supplies these values;
    ''' anything undeclared becomes oacUnderlineOther.
    ''' </summary>
    Private Function convertUnderline(ByVal underLine As PowerPointFileEditor.msoTextUnderlineType) As FontData.oacTextUnderline
        Select Case underLine
            Case msoTextUnderlineType.msoNoUnderline
                Return FontData.oacTextUnderline.oacNoUnderline
            Case msoTextUnderlineType.msoUnderlineDashHeavyLine
                Return FontData.oacTextUnderline.oacUnderlineDashHeavyLine
            Case msoTextUnderlineType.msoUnderlineDashLine
                Return FontData.oacTextUnderline.oacUnderlineDashLine
            Case msoTextUnderlineType.msoUnderlineDashLongHeavyLine
                Return FontData.oacTextUnderline.oacUnderlineDashLongHeavyLine
            Case msoTextUnderlineType.msoUnderlineDashLongLine
                Return FontData.oacTextUnderline.oacUnderlineDashLongLine
            Case msoTextUnderlineType.msoUnderlineDotDashHeavyLine
                Return FontData.oacTextUnderline.oacUnderlineDotDashHeavyLine
            Case msoTextUnderlineType.msoUnderlineDotDashLine
                Return FontData.oacTextUnderline.oacUnderlineDotDashLine
            Case msoTextUnderlineType.msoUnderlineDotDotDashHeavyLine
                Return FontData.oacTextUnderline.oacUnderlineDotDotDashHeavyLine
            Case msoTextUnderlineType.msoUnderlineDotDotDashLine
                Return FontData.oacTextUnderline.oacUnderlineDotDotDashLine
            Case msoTextUnderlineType.msoUnderlineDottedHeavyLine
                Return FontData.oacTextUnderline.oacUnderlineDottedHeavyLine
            Case msoTextUnderlineType.msoUnderlineDottedLine
                Return FontData.oacTextUnderline.oacUnderlineDottedLine
            Case msoTextUnderlineType.msoUnderlineDoubleLine
                Return FontData.oacTextUnderline.oacUnderlineDoubleLine
            Case msoTextUnderlineType.msoUnderlineHeavyLine
                Return FontData.oacTextUnderline.oacUnderlineHeavyLine
            Case msoTextUnderlineType.msoUnderlineMixed
                Return FontData.oacTextUnderline.oacUnderlineMixed
            Case msoTextUnderlineType.msoUnderlineSingleLine
                Return FontData.oacTextUnderline.oacUnderlineSingleLine
            Case msoTextUnderlineType.msoUnderlineWavyDoubleLine
                Return FontData.oacTextUnderline.oacUnderlineWavyDoubleLine
            Case msoTextUnderlineType.msoUnderlineWavyHeavyLine
                Return FontData.oacTextUnderline.oacUnderlineWavyHeavyLine
            Case msoTextUnderlineType.msoUnderlineWavyLine
                Return FontData.oacTextUnderline.oacUnderlineWavyLine
            Case msoTextUnderlineType.msoUnderlineWords
                Return FontData.oacTextUnderline.oacUnderlineWords
            Case Else
                Return FontData.oacTextUnderline.oacUnderlineOther
        End Select
    End Function

    ''' <summary>
    ''' Paragraph alignment for versions other than "12.0", "14.0" and "15.0"; justify-low and Thai
    ''' distribute have no target of their own and fall to oacHAlignOther.
    ''' </summary>
    Private Function convertParaAlignToHAlign(ByVal ppAlign As PowerPointFileEditor.ppParagraphAlignment) As TextData.oacHAlign
        Select Case ppAlign
            Case ppParagraphAlignment.ppAlignCenter
                Return TextData.oacHAlign.oacHAlignCenter
            Case ppParagraphAlignment.ppAlignDistribute
                Return TextData.oacHAlign.oacHAlignDistributed
            Case ppParagraphAlignment.ppAlignJustify
                Return TextData.oacHAlign.oacHAlignJustify
            Case ppParagraphAlignment.ppAlignLeft
                Return TextData.oacHAlign.oacHAlignLeft
            Case ppParagraphAlignment.ppAlignmentMixed
                Return TextData.oacHAlign.oacHAlignMixed
            Case ppParagraphAlignment.ppAlignRight
                Return TextData.oacHAlign.oacHAlignRight
            Case Else
                Return TextData.oacHAlign.oacHAlignOther
        End Select
    End Function

    ''' <summary>
    ''' Same mapping for the Mso paragraph alignment of the newer versions, with justify-low and
    ''' Thai distribute likewise becoming oacHAlignOther.
    ''' </summary>
    Private Function convertMsoParaAlignToHAlign(ByVal msoParaAlign As PowerPointFileEditor.MsoParagraphAlignment) As TextData.oacHAlign
        Select Case msoParaAlign
            Case MsoParagraphAlignment.msoAlignCenter
                Return TextData.oacHAlign.oacHAlignCenter
            Case MsoParagraphAlignment.msoAlignDistribute
                Return TextData.oacHAlign.oacHAlignDistributed
            Case MsoParagraphAlignment.msoAlignJustify
                Return TextData.oacHAlign.oacHAlignJustify
            Case MsoParagraphAlignment.msoAlignLeft
                Return TextData.oacHAlign.oacHAlignLeft
            Case MsoParagraphAlignment.msoAlignMixed
                Return TextData.oacHAlign.oacHAlignMixed
            Case MsoParagraphAlignment.msoAlignRight
                Return TextData.oacHAlign.oacHAlignRight
            Case Else
                Return TextData.oacHAlign.oacHAlignOther
        End Select
    End Function
    '上下左右寄り反転
    Private Sub changeHVAlignLeft(ByVal txtData As TextData)
        ' Only top and bottom, and left and right, are swapped; centre, mixed and other values
        ' stay as they are.
        Select Case txtData.VerticalAlignment
            Case TextData.oacVAlign.oacVAlignBottom
                txtData.VerticalAlignment = TextData.oacVAlign.oacVAlignTop
            Case TextData.oacVAlign.oacVAlignTop
                txtData.VerticalAlignment = TextData.oacVAlign.oacVAlignBottom
        End Select

        Select Case txtData.HorizontalAlignment
            Case TextData.oacHAlign.oacHAlignLeft
                txtData.HorizontalAlignment = TextData.oacHAlign.oacHAlignRight
            Case TextData.oacHAlign.oacHAlignRight
                txtData.HorizontalAlignment = TextData.oacHAlign.oacHAlignLeft
        End Select
    End Sub

    ''' <summary>
    ''' Page setup belongs to the presentation, so the same orientation, width, height and size come
    ''' back for any rangeName.
    ''' </summary>
    Public Function GetPageSetupData(ByVal rangeName As String) As IPageSetupData Implements IFileEditor.GetPageSetupData
        Dim setup As PowerPontPageSetupData
        Dim pps As Object = Nothing
        setup = New PowerPontPageSetupData()
        Try
            pps = mPptPresentation.PageSetup

            setup.Orientation = pps.SlideOrientation
            setup.SlideWidth = pps.SlideWidth
            setup.SlideHeight = pps.SlideHeight
            setup.SlideSize = pps.SlideSize
        Finally
            NAR(pps)
        End Try

        Return setup
    End Function

    ''' <summary>
    ''' Paragraph alignment values read through TextFrame2 on the newer versions and mapped by
    ''' convertMsoParaAlignToHAlign.
    ''' </summary>
    Public Enum MsoParagraphAlignment
        msoAlignCenter = 2
        msoAlignDistribute = 5
        msoAlignJustify = 4
        msoAlignJustifyLow = 7
        msoAlignLeft = 1
        msoAlignMixed = -2
        msoAlignRight = 3
        msoAlignThaiDistribute = 6
    End Enum

    ''' <summary>
    ''' Only the anchors convertHAlign names; any other anchor number falls to oacHAlignOther.
    ''' </summary>
    Public Enum msoHorizontalAnchor
        msoAnchorCenter = 2
        msoAnchorNone = 1
        msoHorizontalAnchorMixed = -2
    End Enum

    ''' <summary>
    ''' Underline styles as returned by UnderlineStyle, mapped by convertUnderline.
    ''' </summary>
    Public Enum msoTextUnderlineType
        msoNoUnderline = 0
        msoUnderlineDashHeavyLine = 8
        msoUnderlineDashLine = 7
        msoUnderlineDashLongHeavyLine = 10
        msoUnderlineDashLongLine = 9
        msoUnderlineDotDashHeavyLine = 12
        msoUnderlineDotDashLine = 11
        msoUnderlineDotDotDashHeavyLine = 14
        msoUnderlineDotDotDashLine = 13
        msoUnderlineDottedHeavyLine = 6
        msoUnderlineDottedLine = 5
        msoUnderlineDoubleLine = 3
        msoUnderlineHeavyLine = 4
        msoUnderlineMixed = -2
        msoUnderlineSingleLine = 2
        msoUnderlineWavyDoubleLine = 17
        msoUnderlineWavyHeavyLine = 16
        msoUnderlineWavyLine = 15
        msoUnderlineWords = 1
    End Enum

    ''' <summary>
    ''' Vertical anchors read from either text frame and mapped by convertVAlign.
    ''' </summary>
    Public Enum msoVerticalAnchor
        msoAnchorBottom = 4
        msoAnchorBottomBaseLine = 5
        msoAnchorMiddle = 3
        msoAnchorTop = 1
        msoAnchorTopBaseline = 2
        msoVerticalAnchorMixed = -2
    End Enum

    ''' <summary>
    ''' Paragraph alignments from the older TextFrame path, mapped by convertParaAlignToHAlign.
    ''' </summary>
    Public Enum ppParagraphAlignment
        ppAlignCenter = 2
        ppAlignDistribute = 5
        ppAlignJustify = 4
        ppAlignJustifyLow = 7
        ppAlignLeft = 1
        ppAlignmentMixed = -2
        ppAlignRight = 3
        ppAlignThaiDistribute = 6
    End Enum
End Class
