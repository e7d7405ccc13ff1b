' Stand-in for Microsoft.Office.Interop.Visio: a ShapeSheet cell holding a formula and its result.
' A formula is a number (with an optional mm/cm/in unit), a quoted string, TRUE/FALSE, RGB(r,g,b),
' or a product of numbers and cells of the same sheet ("Width*0.5"); anything else keeps the last result.
Imports System.Text.RegularExpressions

Public Class Cell
    Private ReadOnly _owner As Shape
    Private _formula As String = ""
    Private _value As Double
    Private _text As String

    Friend Sub New(owner As Shape, name As String, Optional formula As String = "")
        _owner = owner
        Me.Name = name
        Me.Formula = formula
    End Sub

    Public ReadOnly Property Name As String

    Public Property Formula As String
        Get
            Return _formula
        End Get
        Set(value As String)
            _formula = If(value, "")
            Dim f = _formula.Trim().TrimStart("="c).Trim()
            _text = Nothing
            Dim n As Double
            If f.Length >= 2 AndAlso f.StartsWith("""") AndAlso f.EndsWith("""") Then
                _text = f.Substring(1, f.Length - 2).Replace("""""", """")
                _value = If(Double.TryParse(_text, NumberStyles.Float, CultureInfo.InvariantCulture, n), n, 0)
            ElseIf f.Length = 0 Then
                _value = 0
            ElseIf TryNumber(f, n) Then
                _value = n
            ElseIf f.Equals("TRUE", StringComparison.OrdinalIgnoreCase) OrElse f.Equals("FALSE", StringComparison.OrdinalIgnoreCase) Then
                _value = If(f.Length = 4, 1, 0)
            Else
                Dim m = Regex.Match(f, "^RGB\(\s*(\d+)\s*,\s*(\d+)\s*,\s*(\d+)\s*\)$", RegexOptions.IgnoreCase)
                ' A formula matching none of these forms (GUARD, PAR, PNT and other functions)
                ' keeps whatever value the cell last held; Visio evaluates such formulas.
                If m.Success Then _value = CInt(m.Groups(1).Value) + 256 * CInt(m.Groups(2).Value) + 65536 * CInt(m.Groups(3).Value)
            End If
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

    ''' <summary>The result in internal units (inches, radians).</summary>
    Public Property ResultIU As Double
        Get
            Dim v As Double
            If _text Is Nothing AndAlso TryProduct(_formula.Trim().TrimStart("="c), v) Then Return v
            Return _value
        End Get
        Set(value As Double)
            Formula = value.ToString("R", CultureInfo.InvariantCulture)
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

    ''' <summary>The result as text: a string cell's text, else the number in the given units.</summary>
    Public ReadOnly Property ResultStr(unitsNameOrCode As Object) As String
        Get
            If _text IsNot Nothing Then Return _text
            Dim v = ResultIU
            ' Only visMillimeters is converted here; any other unit code returns the value in
            ' inches, whereas Visio converts to the requested unit.
            If unitsNameOrCode IsNot Nothing AndAlso IsNumeric(unitsNameOrCode) AndAlso CInt(unitsNameOrCode) = VisUnitCodes.visMillimeters Then v *= 25.4
            Return v.ToString(CultureInfo.InvariantCulture)
        End Get
    End Property

    Public ReadOnly Property ResultStrU(unitsNameOrCode As Object) As String
        Get
            Return ResultStr(unitsNameOrCode)
        End Get
    End Property

    Friend Function CopyTo(owner As Shape) As Cell
        Dim c As New Cell(owner, Name)
        c._formula = _formula : c._value = _value : c._text = _text
        Return c
    End Function

    Friend Sub SetStored(value As Double, text As String)
        _value = value : _text = text
    End Sub

    Friend ReadOnly Property StoredValue As Double
        Get
            Return _value
        End Get
    End Property

    Friend ReadOnly Property StoredText As String
        Get
            Return _text
        End Get
    End Property

    Private Shared Function TryNumber(f As String, ByRef n As Double) As Boolean
        Dim m = Regex.Match(f, "^([-+]?[0-9]*\.?[0-9]+(?:[eE][-+]?[0-9]+)?)\s*(mm|cm|in)?$", RegexOptions.IgnoreCase)
        If Not m.Success Then Return False
        n = Double.Parse(m.Groups(1).Value, CultureInfo.InvariantCulture)
        Select Case m.Groups(2).Value.ToLowerInvariant()
            Case "mm" : n /= 25.4
            Case "cm" : n /= 2.54
        End Select
        Return True
    End Function

    ''' <summary>Evaluates a product of numbers and cells of the same sheet, e.g. "Width*0.5".</summary>
    Private Function TryProduct(f As String, ByRef v As Double) As Boolean
        If _owner Is Nothing OrElse Not f.Contains("*") AndAlso Not Regex.IsMatch(f, "^[A-Za-z]\w*$") Then Return False
        v = 1
        For Each part In f.Split("*"c)
            Dim p = part.Trim(), n As Double
            If TryNumber(p, n) Then
                v *= n
            ElseIf Regex.IsMatch(p, "^[A-Za-z][\w.]*$") AndAlso Not p.Equals(Name, StringComparison.OrdinalIgnoreCase) AndAlso _owner.HasCell(p) Then
                v *= _owner.Cells(p).ResultIU
            Else
                Return False
            End If
        Next
        Return True
    End Function
End Class
