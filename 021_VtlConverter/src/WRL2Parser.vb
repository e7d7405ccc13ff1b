Namespace Global.DXF

    ''' <summary>
    ''' Reads the line drawing of a VRML 2.0 file: each Shape with an IndexedLineSet becomes a
    ''' layer named by the Shape's DEF name, coloured by its material (emissiveColor or
    ''' diffuseColor), with one line per pair of consecutive coordIndex entries (-1 ends a polyline).
    ''' </summary>
    Public Class WRL2Parser

        ''' <summary>
        ''' Works in one pass over a flat token list, carrying defName, layer, isLineSet and points
        ''' from token to token, so order matters: a DEF names the next Shape, and each coordIndex
        ''' is resolved against the most recent point list, which is not cleared when a new Shape
        ''' starts.
        ''' </summary>
        Public Function ParseWRLFile(fileName As String) As LayerSetOfWrl
            Dim text As New Text.StringBuilder
            For Each line In IO.File.ReadAllLines(fileName)
                ' Everything from the first '#' to the end of the line is dropped, so the "#VRML
                ' V2.0 utf8" header never reaches the tokenizer.
                Dim hash As Integer = line.IndexOf("#"c)
                text.AppendLine(If(hash >= 0, line.Substring(0, hash), line))
            Next
            ' Padding brackets and braces makes each one a token of its own, and commas become
            ' separators, so "point [ 0 0 0, 1.5 0 0 ]" yields "point", "[", "0", "0", "0", "1.5",
            ' "0", "0", "]".
            Dim tokens As String() = text.ToString.Replace("[", " [ ").Replace("]", " ] ").Replace("{", " { ").Replace("}", " } ").Replace(",", " ") _
                .Split(New Char() {" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)

            Dim result As New LayerSetOfWrl
            Dim defName As String = ""
            Dim layer As LayerOfWrl = Nothing
            Dim isLineSet As Boolean = False
            Dim points As New List(Of Double)
            Dim i As Integer = 0
            While i < tokens.Length
                Select Case tokens(i)
                    Case "DEF"
                        i += 1
                        ' The name is held until the next Shape token takes it, so a DEF on any
                        ' node before a Shape names that Shape.
                        defName = tokens(i)
                    Case "Shape"
                        ' A Shape without a DEF name goes to layer "0" and stays white unless a
                        ' colour follows; isLineSet is reset so the previous Shape's geometry type
                        ' does not carry over.
                        layer = New LayerOfWrl With {.Name = If(defName = "", "0", defName), .Color = Drawing.Color.White}
                        defName = ""
                        isLineSet = False
                    Case "emissiveColor", "diffuseColor"
                        If layer IsNot Nothing Then
                            ' Components in 0..1 are scaled by ToByte, so "1 0 0" gives (255, 0,
                            ' 0); if both colour fields appear in one Shape, the later one wins.
                            layer.Color = Drawing.Color.FromArgb(ToByte(tokens(i + 1)), ToByte(tokens(i + 2)), ToByte(tokens(i + 3)))
                        End If
                        ' Together with the i += 1 at the end of the loop, this skips the three
                        ' colour components.
                        i += 3
                    Case "IndexedLineSet"
                        isLineSet = True
                    Case "point"
                        ' ReadNumbers leaves i on the closing "]", and the list holds flat x, y, z
                        ' triples.
                        points = ReadNumbers(tokens, i)
                    Case "coordIndex"
                        Dim indices As List(Of Double) = ReadNumbers(tokens, i)
                        If isLineSet AndAlso layer IsNot Nothing Then
                            ' Each adjacent pair of indices is one line, and pairs touching -1 are
                            ' skipped. So [0, 1, 2, -1] gives 0-1 and 1-2; index*3 picks x,
                            ' index*3+1 picks y, and z is dropped.
                            For k As Integer = 1 To indices.Count - 1
                                If indices(k - 1) < 0 OrElse indices(k) < 0 Then Continue For
                                Dim a As Integer = CInt(indices(k - 1)) * 3, b As Integer = CInt(indices(k)) * 3
                                layer.Lines.Add(New LineOfWrl With {.X1 = points(a), .Y1 = points(a + 1), .X2 = points(b), .Y2 = points(b + 1)})
                            Next
                            ' The Contains check stops a Shape with several coordIndex lists from
                            ' adding its layer twice; a layer that never gets a line is never
                            ' added.
                            If layer.Lines.Count > 0 AndAlso Not result.Layers.Contains(layer) Then result.Layers.Add(layer)
                        End If
                End Select
                i += 1
            End While
            Return result
        End Function

        ''' <summary>
        ''' The numbers of the list that follows tokens(index) ("[ ... ]"); index ends on "]".
        ''' </summary>
        Private Function ReadNumbers(tokens As String(), ByRef index As Integer) As List(Of Double)
            Dim values As New List(Of Double)
            ' Skips the keyword and the "[" that must follow it; without a "]" the loop runs to
            ' the end of the tokens.
            index += 2
            While index < tokens.Length AndAlso tokens(index) <> "]"
                ' A token that is not a number throws a FormatException, which ends the whole
                ' parse.
                values.Add(Double.Parse(tokens(index), Globalization.CultureInfo.InvariantCulture))
                index += 1
            End While
            Return values
        End Function

        Private Function ToByte(value As String) As Integer
            ' Scales a 0..1 component to 0..255, e.g. 0.8 gives 204; a value outside 0..1 gives a
            ' byte that Color.FromArgb rejects.
            Return CInt(Math.Round(Double.Parse(value, Globalization.CultureInfo.InvariantCulture) * 255))
        End Function

    End Class

    ''' <summary>
    ''' The layers (with lines) read from a VRML file.
    ''' </summary>
    Public Class LayerSetOfWrl

        Public ReadOnly Property Layers As New List(Of LayerOfWrl)

        Public ReadOnly Property LayerCount As Integer
            Get
                Return Layers.Count
            End Get
        End Property

        Public ReadOnly Property LineCount As Integer
            Get
                ' Recomputed on every call as the sum of line counts over all layers.
                Return Layers.Sum(Function(l) l.Lines.Count)
            End Get
        End Property

    End Class

    Public Class LayerOfWrl
        Public Property Name As String
        Public Property Color As Drawing.Color
        Public ReadOnly Property Lines As New List(Of LineOfWrl)
    End Class

    Public Class LineOfWrl
        Public Property X1 As Double
        Public Property Y1 As Double
        Public Property X2 As Double
        Public Property Y2 As Double
    End Class

End Namespace
