' Stand-in for Visio's Cell: a formula and a result kept in internal units (inches, radians for angles).
Imports System.Globalization

Namespace Global.Microsoft.Office.Interop.Visio

    Public Class Cell
        Private ReadOnly mShape As Shape
        Private ReadOnly mName As String
        Private mFormula As String = ""
        Private mResult As Double
        Private mResultStr As String
        Private mEvaluating As Boolean
        Private mGlueTarget As Shape

        Friend Sub New(shape As Shape, name As String, formula As String)
            mShape = shape
            mName = name
            Me.Formula = formula
        End Sub

        ''' <summary>Stand-in only: the shape this 1-D end was glued to by GlueToPos, or Nothing.</summary>
        Public ReadOnly Property GlueTarget As Shape
            Get
                Return mGlueTarget
            End Get
        End Property

        Private ReadOnly Property IsAngle As Boolean
            Get
                Return mName.EndsWith("Angle", StringComparison.OrdinalIgnoreCase)
            End Get
        End Property

        Public Property Formula As String
            Get
                Return mFormula
            End Get
            Set(value As String)
                mFormula = If(value, "")
                mResultStr = Nothing
                Dim v As Double
                ' A formula that the evaluator below does not handle is stored without error, and
                ' the cell keeps its previous result; Visio evaluates its whole formula language
                ' instead.
                If TryEval(v) Then mResult = v
            End Set
        End Property

        Public Property FormulaU As String
            Get
                Return Formula
            End Get
            Set(value As String)
                Formula = value
            End Set
        End Property

        Public Property FormulaForce As String
            Get
                Return Formula
            End Get
            Set(value As String)
                Formula = value
            End Set
        End Property

        Public Property FormulaForceU As String
            Get
                Return Formula
            End Get
            Set(value As String)
                Formula = value
            End Set
        End Property

        Public Property ResultIU As Double
            Get
                Dim v As Double
                If TryEval(v) Then mResult = v
                Return mResult
            End Get
            Set(value As Double)
                SetResult(value, If(IsAngle, 81, 65))
            End Set
        End Property

        Public Property ResultIUForce As Double
            Get
                Return ResultIU
            End Get
            Set(value As Double)
                ResultIU = value
            End Set
        End Property

        Public Property Result(UnitsNameOrCode As Object) As Double
            Get
                Return ResultIU / Factor(UnitCode(UnitsNameOrCode))
            End Get
            Set(value As Double)
                SetResult(value * Factor(UnitCode(UnitsNameOrCode)), UnitCode(UnitsNameOrCode))
            End Set
        End Property

        Public ReadOnly Property ResultInt(UnitsNameOrCode As Object, fRound As Short) As Integer
            Get
                Dim v = Result(UnitsNameOrCode)
                Return CInt(If(fRound = 0, Math.Truncate(Math.Round(v, 9)), Math.Round(v)))
            End Get
        End Property

        Public ReadOnly Property ResultStr(UnitsNameOrCode As Object) As String
            Get
                ' The units argument only scales the number: the text comes back bare, in the
                ' invariant culture, where Visio formats the result with the name of its units.
                Dim v = Result(UnitsNameOrCode)
                If mResultStr IsNot Nothing Then Return mResultStr
                Return v.ToString(CultureInfo.InvariantCulture)
            End Get
        End Property

        ''' <summary>Glues this 1-D end cell (BeginX or EndX) to a point of the target given as fractions of its box.</summary>
        Public Sub GlueToPos(SheetObject As Shape, xPercent As Double, yPercent As Double)
            ' The end is moved only once and the target is remembered; Visio also writes a glue
            ' formula, so a glued end follows its target when that shape later moves, which this
            ' stub does not do.
            Dim x As Double, y As Double
            Dim parentSheet = mShape.ContainingShape
            parentSheet.TransformXYFrom(SheetObject, xPercent * SheetObject.Cells("Width").ResultIU, yPercent * SheetObject.Cells("Height").ResultIU, x, y)
            If mName.StartsWith("Begin", StringComparison.OrdinalIgnoreCase) Then
                mShape.SetBegin(x, y)
            Else
                mShape.SetEnd(x, y)
            End If
            mGlueTarget = SheetObject
        End Sub

        ''' <summary>Stores a result given in internal units, writing the formula in the given unit code.</summary>
        Private Sub SetResult(valueIU As Double, code As Integer)
            Dim f = Factor(code)
            mFormula = (valueIU / f).ToString("R", CultureInfo.InvariantCulture) & If(UnitName(code) = "", "", " " & UnitName(code))
            mResult = valueIU
            mResultStr = Nothing
        End Sub

        Private Shared Function UnitCode(units As Object) As Integer
            If TypeOf units Is String Then
                Select Case CStr(units).ToLowerInvariant()
                    Case "pt" : Return 50
                    Case "in" : Return 65
                    Case "mm" : Return 70
                    Case "deg" : Return 81
                    Case "rad" : Return 83
                    Case Else : Return 32
                End Select
            End If
            Return CInt(units)
        End Function

        Private Shared Function UnitName(code As Integer) As String
            Select Case code
                Case 50 : Return "pt"
                Case 70 : Return "mm"
                Case 80, 81 : Return "deg"
                Case 83 : Return "rad"
                Case Else : Return ""
            End Select
        End Function

        ''' <summary>Internal units per one of the given unit.</summary>
        Private Function Factor(code As Integer) As Double
            Select Case code
                Case 50 : Return 1 / 72.0
                Case 70 : Return 1 / 25.4
                Case 80 : Return If(IsAngle, Math.PI / 180, 1.0)
                Case 81 : Return Math.PI / 180
                Case Else : Return 1.0
            End Select
        End Function

        ' ---- formula evaluation: numbers with units, + - * /, parentheses, TRUE/FALSE, strings,
        ' ---- references to this shape's cells and ThePage!, GUARD/THEMEGUARD. Anything else is not evaluated.

        Private Function TryEval(ByRef v As Double) As Boolean
            If mEvaluating OrElse mFormula.Trim() = "" Then Return False
            mEvaluating = True
            Try
                Dim s = mFormula.Trim().TrimStart("="c)
                If s.Length >= 2 AndAlso s.StartsWith("""") AndAlso s.EndsWith("""") Then
                    mResultStr = s.Substring(1, s.Length - 2).Replace("""""", """")
                    v = 0
                    Return True
                End If
                Dim p = 0
                v = ParseSum(s, p)
                SkipSpace(s, p)
                Return p = s.Length
            Catch ex As Exception
                Return False
            Finally
                mEvaluating = False
            End Try
        End Function

        Private Shared Sub SkipSpace(s As String, ByRef p As Integer)
            While p < s.Length AndAlso Char.IsWhiteSpace(s(p))
                p += 1
            End While
        End Sub

        Private Function ParseSum(s As String, ByRef p As Integer) As Double
            Dim v = ParseProduct(s, p)
            Do
                SkipSpace(s, p)
                If p >= s.Length OrElse (s(p) <> "+"c AndAlso s(p) <> "-"c) Then Return v
                Dim op = s(p)
                p += 1
                Dim r = ParseProduct(s, p)
                v = If(op = "+"c, v + r, v - r)
            Loop
        End Function

        Private Function ParseProduct(s As String, ByRef p As Integer) As Double
            Dim v = ParseUnary(s, p)
            Do
                SkipSpace(s, p)
                If p >= s.Length OrElse (s(p) <> "*"c AndAlso s(p) <> "/"c) Then Return v
                Dim op = s(p)
                p += 1
                Dim r = ParseUnary(s, p)
                v = If(op = "*"c, v * r, v / r)
            Loop
        End Function

        Private Function ParseUnary(s As String, ByRef p As Integer) As Double
            SkipSpace(s, p)
            If s(p) = "-"c Then
                p += 1
                Return -ParseUnary(s, p)
            ElseIf s(p) = "+"c Then
                p += 1
                Return ParseUnary(s, p)
            End If
            Return ParsePrimary(s, p)
        End Function

        Private Function ParsePrimary(s As String, ByRef p As Integer) As Double
            Dim start = p
            If s(p) = "("c Then
                p += 1
                Dim v = ParseSum(s, p)
                SkipSpace(s, p)
                If s(p) <> ")"c Then Throw New FormatException(s)
                p += 1
                Return v
            End If
            If Char.IsDigit(s(p)) OrElse s(p) = "."c Then
                While p < s.Length AndAlso (Char.IsDigit(s(p)) OrElse s(p) = "."c OrElse s(p) = "E"c OrElse s(p) = "e"c)
                    p += 1
                End While
                Dim num = Double.Parse(s.Substring(start, p - start), CultureInfo.InvariantCulture)
                SkipSpace(s, p)
                Dim u = p
                While p < s.Length AndAlso (Char.IsLetter(s(p)) OrElse s(p) = "%"c OrElse s(p) = """"c)
                    p += 1
                End While
                Select Case s.Substring(u, p - u).ToLowerInvariant()
                    Case "" : Return If(IsAngle, num * Math.PI / 180, num)
                    Case "pt" : Return num / 72
                    Case "mm" : Return num / 25.4
                    Case "cm" : Return num / 2.54
                    Case "in", "in.", """" : Return num
                    Case "deg" : Return num * Math.PI / 180
                    Case "rad" : Return num
                    Case "%" : Return num / 100
                    Case Else : Throw New FormatException(s)
                End Select
            End If
            While p < s.Length AndAlso (Char.IsLetterOrDigit(s(p)) OrElse "._![]".IndexOf(s(p)) >= 0)
                p += 1
            End While
            Dim ident = s.Substring(start, p - start)
            SkipSpace(s, p)
            If p < s.Length AndAlso s(p) = "("c Then
                p += 1
                Dim arg = ParseSum(s, p)
                SkipSpace(s, p)
                If s(p) <> ")"c OrElse (ident.ToUpperInvariant() <> "GUARD" AndAlso ident.ToUpperInvariant() <> "THEMEGUARD") Then Throw New FormatException(s)
                p += 1
                Return arg
            End If
            Select Case ident.ToUpperInvariant()
                Case "TRUE" : Return 1
                Case "FALSE" : Return 0
            End Select
            If ident.StartsWith("ThePage!", StringComparison.OrdinalIgnoreCase) Then
                Return mShape.ContainingPage.PageSheet.Cells(ident.Substring(8)).ResultIU
            End If
            If mShape.CellExists(ident, 0) = 0 Then Throw New FormatException(s)
            Return mShape.Cells(ident).ResultIU
        End Function

    End Class

End Namespace
