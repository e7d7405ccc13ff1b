''' <summary>
''' Holds one colour as a normalized Visio formula string, with an optional transparency and fill
''' pattern. Every constructor and setter goes through the private ColorString setter, which strips
''' theme wrappers and prefixes "=" to RGB formulas. LongValue and the Red, Green and Blue
''' properties then parse the stored text back into numbers through RgbArray.
''' </summary>
Public Class VistableColour
    Private _value As String = ""
    ''' <summary>
    ''' Stays -1 until Transparency is assigned, because the setter only ever stores values clamped
    ''' into 0 to 100.
    ''' </summary>
    Private _transparency As Single = -1
    Private _FillPattern As String

    Public Sub New()
    End Sub

    Private Property ColorString As String
        Get
            Return _value
        End Get
        Set(value As String)
            ' A tinted theme formula such as THEMEGUARD(TINT(RGB(10,20,30),24)) loses its prefix
            ' and everything from the last comma on, which leaves RGB(10,20,30). The value must
            ' not be Nothing, because Contains is called on it.
            If value.Contains("THEMEGUARD(TINT(") Then
                value = value.Replace("THEMEGUARD(TINT(", "")
                value = value.Substring(0, value.LastIndexOf(","))
            End If
            If value.Contains("THEMEVAL") AndAlso value.Contains("RGB") Then
                Dim startPos As Integer = value.IndexOf("RGB")
                Dim endPos As Integer = value.IndexOf(")", startPos + 1)
                ' The RGB call is cut out only when it is found after the start of the string and
                ' a closing parenthesis follows it.
                If startPos > 0 AndAlso endPos > 0 Then
                    value = value.Substring(startPos, endPos - startPos + 1)
                End If
            End If
            If value = "RGB(255,255,255)+1" Or value = "=RGB(255,255,255)+1" Then
                value = "=RGB(255,255,255)"
            End If
            ' Only bare RGB formulas get the leading "=". Text that already starts with "=", or a
            ' plain number such as a document colour index, is stored as is.
            If value.Length > 3 AndAlso Left(value, 3) = "RGB" Then
                value = "=" & value
            End If
            _value = value
        End Set
    End Property

    Public Property Transparency As Single
        Get
            Return _transparency
        End Get
        Set(value As Single)
            If value < 0 Then
                _transparency = 0
            ElseIf value > 100 Then
                _transparency = 100
            Else
                _transparency = value
            End If
        End Set
    End Property

    Public Property FillPattern As String
        Get
            Return _FillPattern
        End Get
        Set(value As String)
            _FillPattern = value
        End Set
    End Property

    Public Sub New(value As String)
        ColorString = value
    End Sub

    Public Sub New(RGB As String, transp As Single, fillp As String)
        ColorString = RGB
        Transparency = transp
        FillPattern = fillp
    End Sub

    Public Sub New(value As Integer)
        ColorString = Long2String(value)
    End Sub

    Public Sub SetColorAsString(value As String)
        ColorString = value
    End Sub

    Public Sub SetColorAsLong(value As Integer)
        ColorString = Long2String(value)
    End Sub

    Public ReadOnly Property RawString As String
        Get
            Return ColorString
        End Get
    End Property

    Public ReadOnly Property LongValue As Integer
        Get
            Dim parts As String() = RgbArray()
            ' Fewer than three comma-separated parts, a remaining GUARD wrapper or parts that are
            ' not numbers all give 0, the packed value of black.
            If parts.Length < 3 Then
                Return RGB(0, 0, 0)
            ElseIf RawString.Contains("GUARD") Then
                Return RGB(0, 0, 0)
            Else
                Try
                    Return RGB(CInt(parts(0)), CInt(parts(1)), CInt(parts(2)))
                Catch ex As Exception
                    Return RGB(0, 0, 0)
                End Try
            End If
        End Get
    End Property

    Private Function RgbArray() As String()
        ' Stripping "=", "RGB(", ")" and "+1" turns =RGB(10,20,30) into the parts 10, 20 and 30.
        Return RawString.Replace("=", "").Replace("RGB(", "").Replace(")", "").Replace("+1", "").Split(","c)
    End Function

    Public ReadOnly Property Red As Short
        Get
            Dim parts As String() = RgbArray()
            If parts.Length < 3 Then
                Return 0
            Else
                Return CShort(parts(0))
            End If
        End Get
    End Property

    Public ReadOnly Property Green As Short
        Get
            Dim parts As String() = RgbArray()
            If parts.Length < 3 Then
                Return 0
            Else
                Return CShort(parts(1))
            End If
        End Get
    End Property

    Public ReadOnly Property Blue As Short
        Get
            Dim parts As String() = RgbArray()
            If parts.Length < 3 Then
                Return 0
            Else
                Return CShort(parts(2))
            End If
        End Get
    End Property

    Private Function Long2String(value As Integer) As String
        ' Unpacks the layout that VB's RGB builds: red is the low byte, green the next byte and
        ' blue the third. For example, 33023 (128*256+255) becomes =RGB(255,128,0).
        Dim r As String = CStr(value And 255)
        Dim g As String = CStr((value \ 256L) And 255L)
        Dim b As String = CStr((value \ 65536) And 255)
        Return "=RGB(" & r & "," & g & "," & b & ")"
    End Function
End Class
