' Stand-in: the Office drawing-shape model shared by the stand-in Excel, Word and PowerPoint
' (Shape, Shapes, ShapeRange and the selection), held in memory with sizes in points.
Imports System.Runtime.InteropServices

Namespace OfficeModel

    ''' <summary>What a host sheet, page or slide gives its shapes: its selection and its own TextFrame.</summary>
    Public Interface IShapeHost
        ReadOnly Property Selection As ShapeSelection
        Function TextFrameFor(shape As Shape) As Object
    End Interface

    ''' <summary>One drawing shape. Enumerations and tri-states are plain Integers (-1 true, 0 false).</summary>
    Partial Public Class Shape
        Public Property Name As String
        Public Property Type As Integer = 1
        Public Property AutoShapeType As Integer = 1
        Public Property Left As Single
        Public Property Top As Single
        Public Property Width As Single
        Public Property Height As Single
        Public Property Rotation As Single
        Public Property HorizontalFlip As Integer
        Public Property VerticalFlip As Integer
        Public Property Connector As Integer
        Public ReadOnly Property Line As New LineFormat
        Public ReadOnly Property Fill As New FillFormat
        Public ReadOnly Property ConnectorFormat As New ConnectorFormat
        Public ReadOnly Property Adjustments As New Adjustments

        ''' <summary>The drawing id (cNvPr id) that connector ends refer to.</summary>
        Friend ID As Integer
        Friend Hidden As Boolean
        Friend ReadOnly Text As New TextBody
        Friend Items As Shapes
        Friend Owner As Shapes

        Friend Sub New(owner As Shapes)
            Me.Owner = owner
        End Sub

        Public ReadOnly Property GroupItems As Shapes
            Get
                If Items Is Nothing OrElse Type = 20 Then Throw New COMException("This member can only be accessed for a group.")
                Return Items
            End Get
        End Property

        Public ReadOnly Property TextFrame As Object
            Get
                Return Owner.Host.TextFrameFor(Me)
            End Get
        End Property

        Public ReadOnly Property TextFrame2 As TextFrame2
            Get
                Return New TextFrame2(Text)
            End Get
        End Property

        ''' <summary>True (or no argument) replaces the host's selection, False extends it.</summary>
        Public Sub [Select](Optional Replace As Object = Nothing)
            Owner.Host.Selection.Take({Me}, Replace Is Nothing OrElse CBool(Replace))
        End Sub

        Public Sub Copy()
            StandInClipboard.SetShapes({Clip()})
        End Sub

        Public Sub Delete()
            Owner.RemoveItem(Me)
            Owner.Host.Selection.Items.Remove(Me)
        End Sub

        Friend Function Clip() As ClipShape
            Return New ClipShape With {.Name = Name, .Text = Text.Text, .Left = Left, .Top = Top, .Width = Width,
                .Height = Height, .Rotation = Rotation, .FlipH = HorizontalFlip <> 0, .FlipV = VerticalFlip <> 0}
        End Function
    End Class

    ''' <summary>A sheet's, page's or slide's shapes in Z-order (1-based); also a group's GroupItems.</summary>
    Partial Public Class Shapes
        Inherits ItemList(Of Shape)
        Friend ReadOnly Host As IShapeHost
        ''' <summary>Next free drawing id; new shapes are numbered from it and never reuse one.</summary>
        Friend NextID As Integer = 1

        Friend Sub New(host As IShapeHost)
            Me.Host = host
        End Sub

        ''' <summary>A 1-based index, or a name (group members are searched too).</summary>
        Default Public ReadOnly Property Item(Index As Object) As Shape
            Get
                If TypeOf Index Is String Then
                    Dim found = Find(CStr(Index))
                    If found Is Nothing Then Throw New ArgumentException("The item with the specified name wasn't found.")
                    Return found
                End If
                Return mItems(CInt(Index) - 1)
            End Get
        End Property

        Friend Function Find(name As String) As Shape
            For Each s In mItems
                If s.Name = name Then Return s
                If s.Items IsNot Nothing Then
                    Dim inner = s.Items.Find(name)
                    If inner IsNot Nothing Then Return inner
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>A new AutoShape, appended last, with a unique name and the default line and fill.</summary>
        Public Function AddShape(Type As Integer, Left As Single, Top As Single, Width As Single, Height As Single) As Shape
            Dim s = Append(If(Type = 1, "Rectangle", "AutoShape"))
            s.AutoShapeType = Type
            s.Left = Left : s.Top = Top : s.Width = Width : s.Height = Height
            s.Adjustments.Values.AddRange(Presets.DefaultAdjustments(Presets.PresetOf(Type)))
            s.Fill.ForeColor.RGB = &HBD814F
            s.Line.ForeColor.RGB = &H8A5D38
            s.Line.Weight = 2
            Return s
        End Function

        ''' <summary>A new straight line from (BeginX, BeginY) to (EndX, EndY), appended last.</summary>
        Public Function AddLine(BeginX As Single, BeginY As Single, EndX As Single, EndY As Single) As Shape
            Dim s = Append("Straight Connector")
            s.Type = 9 : s.AutoShapeType = -2
            s.Left = Math.Min(BeginX, EndX) : s.Top = Math.Min(BeginY, EndY)
            s.Width = Math.Abs(EndX - BeginX) : s.Height = Math.Abs(EndY - BeginY)
            s.HorizontalFlip = If(EndX < BeginX, -1, 0) : s.VerticalFlip = If(EndY < BeginY, -1, 0)
            s.Fill.Visible = 0
            s.Line.ForeColor.RGB = &HBD814F
            Return s
        End Function

        Private Function Append(baseName As String) As Shape
            Dim s As New Shape(Me) With {.ID = NextID, .Name = baseName & " " & NextID}
            NextID += 1
            AddItem(s)
            Return s
        End Function

        ''' <summary>A 1-based index, a name, or an array of them, resolved now against the current order.</summary>
        Public Function Range(Index As Object) As ShapeRange
            Dim keys As IEnumerable = If(TypeOf Index Is Array, CType(Index, IEnumerable), {Index})
            Dim picked As New List(Of Shape)
            For Each k In keys
                picked.Add(Item(k))
            Next
            Return New ShapeRange(picked)
        End Function
    End Class

    ''' <summary>A fixed set of shapes taken from a Shapes collection.</summary>
    Partial Public Class ShapeRange
        Inherits ItemList(Of Shape)

        Friend Sub New(shapes As List(Of Shape))
            mItems.AddRange(shapes)
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return mItems(0).Name
            End Get
        End Property

        Public ReadOnly Property TextFrame2 As TextFrame2
            Get
                Return mItems(0).TextFrame2
            End Get
        End Property

        ''' <summary>Throws when a member cannot be selected (hidden, or a comment).</summary>
        Public Sub [Select](Optional Replace As Object = Nothing)
            If Count > 0 Then mItems(0).Owner.Host.Selection.Take(mItems, Replace Is Nothing OrElse CBool(Replace))
        End Sub

        Public Sub Delete()
            For Each s In mItems
                s.Delete()
            Next
        End Sub
    End Class

    ''' <summary>The shapes selected last; a host's own Selection class adds its members to this.</summary>
    Public Class ShapeSelection
        Friend ReadOnly Items As New List(Of Shape)

        Friend Sub Take(shapes As IEnumerable(Of Shape), replace As Boolean)
            If shapes.Any(Function(s) s.Hidden OrElse s.Type = 4) Then Throw New COMException("The shape cannot be selected.")
            If replace Then Items.Clear()
            For Each s In shapes
                If Not Items.Contains(s) Then Items.Add(s)
            Next
        End Sub

        ''' <summary>Puts one clipboard shape per selected shape on the stand-in clipboard.</summary>
        Public Sub Copy()
            StandInClipboard.SetShapes(Items.Select(Function(s) s.Clip()))
        End Sub
    End Class

End Namespace
