' Stand-in for Visio's Shape, Shapes and Characters: in-memory shapes with cells, text, groups and glue.
Imports System.Runtime.InteropServices

Namespace Global.Microsoft.Office.Interop.Visio

    Public Class Shapes
        Inherits Global.HostStandIns.ItemList(Of Shape)

        Default Public ReadOnly Property Item(index As Object) As Shape
            Get
                ' Only a number works here, because a shape name fails in CInt. Visio also accepts
                ' a shape name.
                Return mItems(CInt(index) - 1)
            End Get
        End Property
    End Class

    Public Class Shape
        Private ReadOnly mPage As Page
        Private mParent As Shape
        Private ReadOnly mType As Short
        Private ReadOnly mMaster As Master
        Private ReadOnly mOneD As Boolean
        Private ReadOnly mShapes As New Shapes
        Private ReadOnly mCells As New Dictionary(Of String, Cell)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly mRows As New HashSet(Of String)
        Private mName As String
        Private mText As String = ""
        Private mStyle As String = "Normal"
        ''' <summary>Character-section rows after row 0: {begin, end} of the text each one formats.</summary>
        Private ReadOnly mCharRuns As New List(Of Integer())

        Friend Sub New(page As Page, parent As Shape, type As VisShapeTypes, master As Master, oneD As Boolean)
            mPage = page
            mParent = parent
            mType = CShort(type)
            mMaster = master
            mOneD = oneD
            If type = VisShapeTypes.visTypePage Then Return
            mName = page.UniqueName(If(master Is Nothing, If(type = VisShapeTypes.visTypeGroup, "Group", "Sheet"), master.Name))
            For Each n In New String() {"PinX", "PinY", "Width", "Height"}
                AddCell(n, "0")
            Next
            AddCell("LocPinX", "Width*0.5")
            AddCell("LocPinY", "Height*0.5")
            AddCell("Angle", "0 deg")
            AddCell("FlipX", "FALSE")
            AddCell("FlipY", "FALSE")
            ' The Normal style's solid line and solid fill.
            AddCell("LinePattern", "1")
            AddCell("FillPattern", "1")
            If oneD Then
                For Each n In New String() {"BeginX", "BeginY", "EndX", "EndY"}
                    AddCell(n, "0")
                Next
            End If
        End Sub

        Friend Function AddCell(name As String, formula As String) As Cell
            Dim c = New Cell(Me, name, formula)
            mCells(name) = c
            Return c
        End Function

        ' ---- identity and place

        Public Property Name As String
            Get
                Return mName
            End Get
            Set(value As String)
                mName = value
            End Set
        End Property

        Public ReadOnly Property Type As Short
            Get
                Return mType
            End Get
        End Property

        Public ReadOnly Property OneD As Boolean
            Get
                Return mOneD
            End Get
        End Property

        Public ReadOnly Property Master As Master
            Get
                Return mMaster
            End Get
        End Property

        Public Property Style As String
            Get
                Return mStyle
            End Get
            Set(value As String)
                ' Only the style's name is stored. Unlike in Visio, the style's line, fill and
                ' text settings are not applied to the shape's cells.
                mStyle = value
            End Set
        End Property

        Public ReadOnly Property Shapes As Shapes
            Get
                Return mShapes
            End Get
        End Property

        Public ReadOnly Property ContainingPage As Page
            Get
                Return mPage
            End Get
        End Property

        ''' <summary>The group holding this shape; the page sheet for a top-level shape; Nothing for the page sheet.</summary>
        Public ReadOnly Property ContainingShape As Shape
            Get
                If mType = VisShapeTypes.visTypePage Then Return Nothing
                Return If(mParent, mPage.PageSheet)
            End Get
        End Property

        Public ReadOnly Property Document As Document
            Get
                Return mPage.Document
            End Get
        End Property

        Public ReadOnly Property Application As Application
            Get
                Return mPage.Application
            End Get
        End Property

        Private ReadOnly Property Container As Shapes
            Get
                Return If(mParent Is Nothing, mPage.Shapes, mParent.Shapes)
            End Get
        End Property

        ' ---- cells

        Public ReadOnly Property Cells(localeSpecificCellName As String) As Cell
            Get
                Dim c As Cell = Nothing
                If mCells.TryGetValue(localeSpecificCellName, c) Then Return c
                If New String() {"BeginX", "BeginY", "EndX", "EndY"}.Contains(localeSpecificCellName, StringComparer.OrdinalIgnoreCase) OrElse
                        localeSpecificCellName.StartsWith("User.", StringComparison.OrdinalIgnoreCase) OrElse localeSpecificCellName.StartsWith("Prop.", StringComparison.OrdinalIgnoreCase) Then
                    Throw New COMException("Unexpected end of file. (no cell " & localeSpecificCellName & " in " & mName & ")")
                End If
                ' Any other unknown name is created here as an empty cell. Visio raises an error
                ' for a cell the shape lacks. From then on, CellExists reports this cell as
                ' present.
                Return AddCell(localeSpecificCellName, "")
            End Get
        End Property

        Public ReadOnly Property CellExists(localeSpecificCellName As String, fExistsLocally As Short) As Short
            Get
                Return CShort(If(mCells.ContainsKey(localeSpecificCellName), -1, 0))
            End Get
        End Property

        Public ReadOnly Property CellsSRC(Section As Short, Row As Short, Column As Short) As Cell
            Get
                If Section <> VisSectionIndices.visSectionCharacter Then Return Cells("SRC" & Section & "." & Row & "." & Column)
                Dim n As String
                Select Case Column
                    Case 0 : n = "Char.Font"
                    Case 1 : n = "Char.Color"
                    Case 2 : n = "Char.Style"
                    Case 4 : n = "Char.Pos"
                    Case 7 : n = "Char.Size"
                    Case 8 : n = "Char.DblUnderline"
                    Case 10 : n = "Char.Strikethru"
                    Case 13 : n = "Char.DoubleStrikethrough"
                    Case 16 : n = "Char.Letterspace"
                    Case 51 : n = "Char.AsianFont"
                    Case Else : n = "Char.Column" & Column
                End Select
                Return Cells(If(Row > 0, n & "[" & (Row + 1) & "]", n))
            End Get
        End Property

        Public ReadOnly Property RowExists(Section As Short, Row As Short, fExistsLocally As Short) As Short
            Get
                Return CShort(If(mRows.Contains(Section & "," & Row), -1, 0))
            End Get
        End Property

        Public Function AddRow(Section As Short, Row As Short, RowTag As Short) As Short
            mRows.Add(Section & "," & Row)
            If Section = VisSectionIndices.visSectionObject AndAlso Row = VisRowIndices.visRowTextXForm Then
                AddCell("TxtWidth", "Width*1")
                AddCell("TxtHeight", "Height*1")
                AddCell("TxtPinX", "Width*0.5")
                AddCell("TxtPinY", "Height*0.5")
                AddCell("TxtLocPinX", "TxtWidth*0.5")
                AddCell("TxtLocPinY", "TxtHeight*0.5")
                AddCell("TxtAngle", "0 deg")
            End If
            ' The requested index comes back unchanged and RowTag is ignored. Visio returns the
            ' index of the row it actually added.
            Return Row
        End Function

        ''' <summary>Adds a named row to the User (242) or Prop (243) section, with Value and Prompt cells.</summary>
        Public Function AddNamedRow(Section As Short, RowName As String, RowTag As Short) As Short
            Dim prefix = If(Section = VisSectionIndices.visSectionProp, "Prop.", "User.")
            AddCell(prefix & RowName, "0")
            AddCell(prefix & RowName & ".Prompt", """""")
            ' The row is recorded under its name, so RowExists with a row number never finds it.
            ' The returned number counts rows of every section. Visio returns the new row's index
            ' within its section.
            mRows.Add(Section & "," & RowName)
            Return CShort(mRows.Count - 1)
        End Function

        ' ---- text

        Public Property Text As String
            Get
                Return mText
            End Get
            Set(value As String)
                mText = If(value, "")
                mCharRuns.Clear()
            End Set
        End Property

        Public ReadOnly Property CharCount As Integer
            Get
                Return mText.Length
            End Get
        End Property

        ''' <summary>A new object on each access, spanning the whole text.</summary>
        Public ReadOnly Property Characters As Characters
            Get
                Return New Characters(Me)
            End Get
        End Property

        Friend Sub ReplaceText(b As Integer, e As Integer, s As String)
            ' Character rows keep their begin and end offsets when the text around them changes.
            ' In Visio, formatting runs move with the text.
            mText = mText.Substring(0, b) & s & mText.Substring(e)
        End Sub

        ''' <summary>The Character row formatting [b, e): its own row when one exists (or create is set), else the row holding b.</summary>
        Friend Function CharRow(b As Integer, e As Integer, create As Boolean) As Short
            Dim i = mCharRuns.FindIndex(Function(r) r(0) = b AndAlso r(1) = e)
            If i >= 0 Then Return CShort(i + 1)
            If create AndAlso Not (b = 0 AndAlso e = mText.Length) Then
                mCharRuns.Add(New Integer() {b, e})
                Return CShort(mCharRuns.Count)
            End If
            i = mCharRuns.FindLastIndex(Function(r) r(0) <= b AndAlso b < r(1))
            Return CShort(i + 1)
        End Function

        ' ---- creation inside a group, grouping and deleting

        Public Function Drop(ObjectToDrop As Object, xPos As Double, yPos As Double) As Shape
            Return DropInto(mPage, Me, ObjectToDrop, xPos, yPos)
        End Function

        Public Function DrawRectangle(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Shape
            Return DrawRectangleInto(mPage, Me, x1, y1, x2, y2)
        End Function

        ''' <summary>
        ''' Page.Drop and Shape.Drop pass their object straight in, so only a Master works here.
        ''' Visio can also drop shapes and selections.
        ''' </summary>
        Friend Shared Function DropInto(page As Page, parent As Shape, master As Master, x As Double, y As Double) As Shape
            Dim s = New Shape(page, parent, VisShapeTypes.visTypeShape, master, master.OneD)
            ' Every master gets the same size here: a 1-inch horizontal line or a 1 by 0.75 box,
            ' centred on the drop point. Visio uses the master's own geometry.
            If s.OneD Then
                s.SetEnds(x - 0.5, y, x + 0.5, y)
            Else
                s.SetBox(x, y, 1, 0.75)
            End If
            s.Container.AddItem(s)
            Return s
        End Function

        Friend Shared Function DrawRectangleInto(page As Page, parent As Shape, x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Shape
            Dim s = New Shape(page, parent, VisShapeTypes.visTypeShape, Nothing, False)
            s.SetBox((x1 + x2) / 2, (y1 + y2) / 2, Math.Abs(x2 - x1), Math.Abs(y2 - y1))
            s.Container.AddItem(s)
            Return s
        End Function

        ''' <summary>Creates an empty group in the given container (Nothing = the page) with the given box.</summary>
        Friend Shared Function NewGroup(page As Page, parent As Shape, pinX As Double, pinY As Double, width As Double, height As Double) As Shape
            Dim g = New Shape(page, parent, VisShapeTypes.visTypeGroup, Nothing, False)
            g.SetBox(pinX, pinY, width, height)
            g.Container.AddItem(g)
            Return g
        End Function

        Friend Sub SetBox(pinX As Double, pinY As Double, width As Double, height As Double)
            Cells("PinX").ResultIU = pinX
            Cells("PinY").ResultIU = pinY
            Cells("Width").ResultIU = width
            Cells("Height").ResultIU = height
        End Sub

        ''' <summary>Puts this shape, given in the parent frame, into the group g (appended last), in g's frame.</summary>
        Friend Sub MoveInto(g As Shape)
            Dim ends = EndPoints()
            Dim x As Double, y As Double
            Container.RemoveItem(Me)
            g.TransformXYFrom(ContainingShape, Cells("PinX").ResultIU, Cells("PinY").ResultIU, x, y)
            mParent = If(g.Type = VisShapeTypes.visTypePage, Nothing, g)
            Container.AddItem(Me)
            PlaceAt(x, y, ends, g)
        End Sub

        Private Function EndPoints() As Double()
            If Not mOneD Then Return Nothing
            Dim p = ContainingShape
            Dim e(3) As Double
            p.LocalToPage(Cells("BeginX").ResultIU, Cells("BeginY").ResultIU, e(0), e(1))
            p.LocalToPage(Cells("EndX").ResultIU, Cells("EndY").ResultIU, e(2), e(3))
            Return e
        End Function

        Private Sub PlaceAt(x As Double, y As Double, ends As Double(), frame As Shape)
            If ends Is Nothing Then
                Cells("PinX").ResultIU = x
                Cells("PinY").ResultIU = y
                Return
            End If
            frame.PageToLocal(ends(0), ends(1), ends(0), ends(1))
            frame.PageToLocal(ends(2), ends(3), ends(2), ends(3))
            SetEnds(ends(0), ends(1), ends(2), ends(3))
        End Sub

        ''' <summary>Puts this single shape into a new group of the same box, in its own container; the group comes last.</summary>
        Public Function Group() As Shape
            Dim cx As Double, cy As Double
            LocalToParent(Cells("Width").ResultIU / 2, Cells("Height").ResultIU / 2, cx, cy)
            Dim g = NewGroup(mPage, mParent, cx, cy, Cells("Width").ResultIU, Cells("Height").ResultIU)
            MoveInto(g)
            Return g
        End Function

        ''' <summary>Moves the members to this group's container, last and in order, and removes the group.</summary>
        Public Sub Ungroup()
            If mType <> VisShapeTypes.visTypeGroup Then Throw New COMException("Ungroup: " & mName & " is not a group")
            Dim target = ContainingShape
            Dim angle = Cells("Angle").ResultIU
            For Each m In mShapes.ToList()
                m.MoveInto(target)
                If Not m.OneD Then m.Cells("Angle").ResultIU = m.Cells("Angle").ResultIU + angle
            Next
            Delete()
        End Sub

        Public Sub Delete()
            If mType = VisShapeTypes.visTypePage Then Throw New COMException("The page sheet cannot be deleted")
            Container.RemoveItem(Me)
            Application.ForgetShape(Me)
        End Sub

        ' ---- geometry

        Public Sub SetCenter(xPos As Double, yPos As Double)
            If mOneD Then
                Dim dx = xPos - Cells("PinX").ResultIU, dy = yPos - Cells("PinY").ResultIU
                SetEnds(Cells("BeginX").ResultIU + dx, Cells("BeginY").ResultIU + dy, Cells("EndX").ResultIU + dx, Cells("EndY").ResultIU + dy)
            Else
                Cells("PinX").ResultIU = xPos
                Cells("PinY").ResultIU = yPos
            End If
        End Sub

        Public Sub SetBegin(xPos As Double, yPos As Double)
            If Not mOneD Then Throw New COMException("SetBegin: " & mName & " is not a 1-D shape")
            SetEnds(xPos, yPos, Cells("EndX").ResultIU, Cells("EndY").ResultIU)
        End Sub

        Public Sub SetEnd(xPos As Double, yPos As Double)
            If Not mOneD Then Throw New COMException("SetEnd: " & mName & " is not a 1-D shape")
            SetEnds(Cells("BeginX").ResultIU, Cells("BeginY").ResultIU, xPos, yPos)
        End Sub

        ''' <summary>Sets both ends of a 1-D shape and derives its pin, length and angle.</summary>
        Private Sub SetEnds(bx As Double, by As Double, ex As Double, ey As Double)
            Cells("BeginX").ResultIU = bx
            Cells("BeginY").ResultIU = by
            Cells("EndX").ResultIU = ex
            Cells("EndY").ResultIU = ey
            SetBox((bx + ex) / 2, (by + ey) / 2, Math.Sqrt((ex - bx) ^ 2 + (ey - by) ^ 2), 0)
            Cells("Angle").ResultIU = Math.Atan2(ey - by, ex - bx)
        End Sub

        ''' <summary>Maps a point from OtherShape's local frame into this shape's local frame.</summary>
        Public Sub TransformXYFrom(OtherShape As Shape, x As Double, y As Double, ByRef xprime As Double, ByRef yprime As Double)
            OtherShape.LocalToPage(x, y, x, y)
            PageToLocal(x, y, xprime, yprime)
        End Sub

        Friend Sub LocalToParent(x As Double, y As Double, ByRef px As Double, ByRef py As Double)
            Dim dx = x - Cells("LocPinX").ResultIU, dy = y - Cells("LocPinY").ResultIU
            If Cells("FlipX").ResultIU <> 0 Then dx = -dx
            If Cells("FlipY").ResultIU <> 0 Then dy = -dy
            Dim a = Cells("Angle").ResultIU
            px = Cells("PinX").ResultIU + dx * Math.Cos(a) - dy * Math.Sin(a)
            py = Cells("PinY").ResultIU + dx * Math.Sin(a) + dy * Math.Cos(a)
        End Sub

        Private Sub LocalToPage(x As Double, y As Double, ByRef px As Double, ByRef py As Double)
            px = x
            py = y
            If mType = VisShapeTypes.visTypePage Then Return
            LocalToParent(x, y, px, py)
            If mParent IsNot Nothing Then mParent.LocalToPage(px, py, px, py)
        End Sub

        Private Sub PageToLocal(x As Double, y As Double, ByRef lx As Double, ByRef ly As Double)
            lx = x
            ly = y
            If mType = VisShapeTypes.visTypePage Then Return
            If mParent IsNot Nothing Then mParent.PageToLocal(x, y, x, y)
            Dim a = -Cells("Angle").ResultIU
            Dim dx = x - Cells("PinX").ResultIU, dy = y - Cells("PinY").ResultIU
            Dim rx = dx * Math.Cos(a) - dy * Math.Sin(a), ry = dx * Math.Sin(a) + dy * Math.Cos(a)
            If Cells("FlipX").ResultIU <> 0 Then rx = -rx
            If Cells("FlipY").ResultIU <> 0 Then ry = -ry
            lx = rx + Cells("LocPinX").ResultIU
            ly = ry + Cells("LocPinY").ResultIU
        End Sub
    End Class

    ''' <summary>A range of a shape's text; Shape.Characters gives a new one spanning all of it.</summary>
    Public Class Characters
        Private ReadOnly mShape As Shape
        Private mBegin As Integer
        Private mEnd As Integer

        Friend Sub New(shape As Shape)
            mShape = shape
            mEnd = shape.CharCount
        End Sub

        Public Property Begin As Integer
            Get
                Return mBegin
            End Get
            Set(value As Integer)
                mBegin = Math.Max(0, Math.Min(value, mShape.CharCount))
                If mEnd < mBegin Then mEnd = mBegin
            End Set
        End Property

        Public Property [End] As Integer
            Get
                Return mEnd
            End Get
            Set(value As Integer)
                mEnd = Math.Max(mBegin, Math.Min(value, mShape.CharCount))
            End Set
        End Property

        ''' <summary>Replaces the range with value; the range then covers the new text.</summary>
        Public Property Text As String
            Get
                Return mShape.Text.Substring(mBegin, mEnd - mBegin)
            End Get
            Set(value As String)
                mShape.ReplaceText(mBegin, mEnd, If(value, ""))
                mEnd = mBegin + If(value, "").Length
            End Set
        End Property

        ''' <summary>Sets a Character cell of the range's own row; a size is in points.</summary>
        Public WriteOnly Property CharProps(CellIndex As Short) As Short
            Set(value As Short)
                Dim c = mShape.CellsSRC(VisSectionIndices.visSectionCharacter, mShape.CharRow(mBegin, mEnd, True), CellIndex)
                c.Result(If(CellIndex = VisCellIndices.visCharacterSize, VisUnitCodes.visPoints, 0)) = value
            End Set
        End Property

        Public ReadOnly Property CharPropsRow(BiasLorR As Short) As Short
            Get
                Return mShape.CharRow(mBegin, mEnd, False)
            End Get
        End Property

        ''' <summary>Replaces the range with the clipboard's text.</summary>
        Public Sub Paste()
            ' Reads only this stub's clipboard holder, not the system clipboard that Visio pastes
            ' from.
            If Global.HostStandIns.StandInClipboard.Text Is Nothing Then Throw New COMException("The clipboard holds no text")
            Text = Global.HostStandIns.StandInClipboard.Text
        End Sub

        Public Sub Delete()
            Text = ""
        End Sub
    End Class

End Namespace
