''' <summary>
''' Maps named palette entries to RGB formula strings and turns colour strings into packed integers.
''' BasicColor supplies the formula text and CommonColor wraps it in a VistableColour. Color2Long
''' parses either an RGB formula or a document colour index, and Long2Color goes back from a packed
''' integer to a VistableColour.
''' </summary>
Public Class VistableColorServiceProvider
    Public Enum BasicColorsConstants
        RGB_BLUE
        RGB_PURPLE
        RGB_RED
        RGB_BLACK
        RGB_WHITE_PLUS
        RGB_GRAY
        RGB_LIGHTGRAY
        RGB_DARKGRAY
        RGB_GREEN
        RGB_DARKBLUE
        RGB_PINK
        RGB_ORANGE
        RGB_YELLOW
        RGB_LIGHTRED
        RGB_LIGHTERRED
    End Enum
    Public Function CommonColor(value As BasicColorsConstants) As VistableColour
        Return New VistableColour(BasicColor(value))

    End Function

    ''' <summary>
    ''' Unlisted values fall through to black. RGB_WHITE_PLUS returns a formula with a trailing +1,
    ''' which VistableColour rewrites to plain white.
    ''' </summary>
    Public Shared Function BasicColor(value As BasicColorsConstants) As String
        Select Case value
            Case BasicColorsConstants.RGB_BLACK
                Return "RGB(0,0,0)"
            Case BasicColorsConstants.RGB_BLUE
                Return "RGB(75,75,255)"
            Case BasicColorsConstants.RGB_DARKBLUE
                Return "RGB(2,40,121)"
            Case BasicColorsConstants.RGB_DARKGRAY
                Return "RGB(100,100,100)"
            Case BasicColorsConstants.RGB_GRAY
                Return "RGB(243,243,243)"
            Case BasicColorsConstants.RGB_GREEN
                Return "RGB(12,221,32)"
            Case BasicColorsConstants.RGB_LIGHTGRAY
                Return "RGB(200,200,200)"
            Case BasicColorsConstants.RGB_ORANGE
                Return "RGB(238,159,7)"
            Case BasicColorsConstants.RGB_PINK
                Return "RGB(255,0,255)"
            Case BasicColorsConstants.RGB_PURPLE
                Return "RGB(221,225,254)"
            Case BasicColorsConstants.RGB_RED
                Return "RGB(230,138,138)"
            Case BasicColorsConstants.RGB_WHITE_PLUS
                Return "RGB(255,255,255)+1"
            Case BasicColorsConstants.RGB_YELLOW
                Return "RGB(255,255,153)"
            Case BasicColorsConstants.RGB_LIGHTRED
                Return "RGB(255,138,138)"
            Case BasicColorsConstants.RGB_LIGHTERRED
                Return "RGB(255,198,198)"
            Case Else
                Return "RGB(0,0,0)"
        End Select

    End Function
    ''' <summary>
    ''' Returns the packed value that VB's RGB builds, Red + Green*256 + Blue*65536. Empty or
    ''' Nothing input gives 0, which is the value for black.
    ''' </summary>
    Public Function Color2Long(value As String, doc As Microsoft.Office.Interop.Visio.Document) As Integer
        'Eine Instanz von VistableColour anlegen
        If value Is Nothing Then
            Return RGB(0, 0, 0)
        ElseIf value.Length <= 0 Then
            Return RGB(0, 0, 0)
        ElseIf value.Contains("RGB") Then
            Return New VistableColour(value).LongValue
        Else
            Dim doc_colornr As Integer = -1
            Try
                ' Text without RGB is taken as an index into the document's colour table. Text
                ' that CInt cannot convert becomes -1 and yields black, and a literal "-1" is
                ' treated the same way.
                doc_colornr = CInt(value)
            Catch ex As Exception
                doc_colornr = -1

            End Try
            If doc_colornr = -1 Then
                Return RGB(0, 0, 0)
            Else
                Dim docObj As New visTABLEDocumentObject(doc)
                ' Indexes above the collection's Count give black, so "3" in a document with two
                ' colours returns 0.
                If doc_colornr <= docObj.DocColors.Count Then
                    Dim c As Microsoft.Office.Interop.Visio.Color = docObj.DocColors(doc_colornr)
                    Return RGB(c.Red, c.Green, c.Blue)
                Else
                    Return RGB(0, 0, 0)
                End If
            End If

        End If
    End Function
    Public Function Long2Color(value As Integer) As VistableColour
        Return New VistableColour(value)
    End Function
End Class
