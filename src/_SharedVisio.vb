Imports Visio = Microsoft.Office.Interop.Visio

''' <summary>
''' Kinds of value kept in a User cell.
''' </summary>
Friend Enum DataKinds
    _String
End Enum

''' <summary>
''' Helpers for Visio shapes, cells and windows.
''' </summary>
Friend Module _SharedVisio
    ''' <summary>
    ''' An Office colour (red in the low byte) as a Visio formula, e.g. 255 gives "RGB(255,0,0)".
    ''' </summary>
    Public Function ColorToRGBString(ByVal color As Long) As String
        Return String.Format("RGB({0},{1},{2})", color And &HFF, (color >> 8) And &HFF, (color >> 16) And &HFF)
    End Function

    ''' <summary>
    ''' The shape that takes the text typed into shape: for a group that is not its own text target,
    ''' its top member, at any depth. textAngleBeforeIsEx is set when that shape ends up flipped
    ''' vertically against shape, so that its text shows upside down and needs another 180 degrees.
    ''' </summary>
    Public Function GetTextEditShape(ByVal shape As Visio.Shape, ByRef textAngleBeforeIsEx As Boolean) As Visio.Shape
        Dim target As Visio.Shape = shape
        textAngleBeforeIsEx = False
        Do While target.Type = Visio.VisShapeTypes.visTypeGroup AndAlso target.Shapes.Count > 0 AndAlso _
                 target.CellExists("IsTextEditTarget", Visio.VisExistsFlags.visExistsAnywhere) <> 0 AndAlso target.Cells("IsTextEditTarget").ResultIU = 0
            target = target.Shapes(target.Shapes.Count)
            If target.Cells("FlipY").ResultIU <> 0 Then textAngleBeforeIsEx = Not textAngleBeforeIsEx
        Loop
        Return target
    End Function

    ''' <summary>
    ''' The ID of the document's font with the name, or 0 when it has none.
    ''' </summary>
    Public Function GetFontID(ByVal doc As Visio.Document, ByVal fontName As String) As Short
        Try
            Return doc.Fonts.Item(fontName).ID
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' The offset from a shape's centre to its pin in its parent's coordinates, for a shape of the
    ''' size, local pin, flips and angle (radians).
    ''' </summary>
    Public Sub Visio_GetCenterPoint(ByVal angle As Double, ByVal width As Double, ByVal height As Double, ByVal locPinX As Double, ByVal locPinY As Double, _
                                    ByVal flipX As Boolean, ByVal flipY As Boolean, ByRef centerToPinX As Double, ByRef centerToPinY As Double)
        Dim x As Double = locPinX - width / 2
        Dim y As Double = locPinY - height / 2
        If flipX Then x = -x
        If flipY Then y = -y
        centerToPinX = x * Math.Cos(angle) - y * Math.Sin(angle)
        centerToPinY = x * Math.Sin(angle) + y * Math.Cos(angle)
    End Sub

    ''' <summary>
    ''' The value of the shape's User cell with the name, or "" when the shape has no such cell.
    ''' </summary>
    Public Function Visio_GetUserCell(ByVal shape As Visio.Shape, ByVal name As String, ByVal kind As DataKinds) As String
        If shape.CellExists("User." & name, Visio.VisExistsFlags.visExistsAnywhere) = 0 Then Return ""
        Return shape.Cells("User." & name).ResultStr(Visio.VisUnitCodes.visNoCast)
    End Function

    ''' <summary>
    ''' Writes the value (and the prompt, if any) into the shape's User cell with the name, adding
    ''' the row first when it is missing. A _String value is written as a quoted string.
    ''' </summary>
    Public Sub Visio_SetUserCell(ByVal shape As Visio.Shape, ByVal name As String, ByVal value As Object, ByVal kind As DataKinds, ByVal prompt As String)
        If shape.CellExists("User." & name, Visio.VisExistsFlags.visExistsAnywhere) = 0 Then shape.AddNamedRow(Visio.VisSectionIndices.visSectionUser, name, 0)
        shape.Cells("User." & name).FormulaForceU = toFormula(value, kind)
        If prompt IsNot Nothing Then shape.Cells("User." & name & ".Prompt").FormulaForceU = toFormula(prompt, DataKinds._String)
    End Sub

    Private Function toFormula(ByVal value As Object, ByVal kind As DataKinds) As String
        If kind = DataKinds._String Then Return """" & CStr(value).Replace("""", """""") & """"
        Return CStr(value)
    End Function

    ''' <summary>
    ''' Takes the shape out of the page's theme: each theme index cell that exists is set to 0
    ''' (no theme). Versions without themes have none of these cells.
    ''' </summary>
    Public Sub SetDefaultThemeProp(ByVal shape As Visio.Shape)
        For Each cellName As String In New String() {"ThemeIndex", "ColorSchemeIndex", "EffectSchemeIndex", "ConnectorSchemeIndex", "FontSchemeIndex"}
            If shape.CellExists(cellName, Visio.VisExistsFlags.visExistsAnywhere) <> 0 Then shape.Cells(cellName).FormulaForceU = "0"
        Next
    End Sub

    ''' <summary>
    ''' Makes Visio's main window the owner of the form, when that window is a WinForms form of this
    ''' process, so the form stays in front of it. The caller then shows the form.
    ''' </summary>
    Public Sub SetFormToVisioChild(ByVal form As Form, ByVal app As Visio.Application)
        Dim owner As Form = TryCast(Control.FromHandle(New IntPtr(app.WindowHandle32)), Form)
        If owner IsNot Nothing Then form.Owner = owner
    End Sub
End Module
