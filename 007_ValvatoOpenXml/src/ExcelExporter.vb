' Writes sheet data, a header list plus rows of cells, either as delimited text in ISO-8859-1 or
' as an Open XML spreadsheet package built with the Open XML SDK. For a workbook, column layouts
' are first read from any file already at the target path, then the file is recreated and a
' stylesheet is built before any sheet is written. The stylesheet step fills StyleIds, which maps
' each background color to a cell format index; the cell loop later reads that map, so the
' stylesheet must exist first. Each cell goes through CreateCell, which chooses formula, number or
' inline text, while ColumnLetter supplies the column part of its reference.
Imports System.IO
Imports System.Text
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Valvato.Core.IO

Public Class ExcelExporter
    Implements IExcelExporter

    ''' <summary>
    ''' Maps a background color string, exactly as given by the cells, to its index in the
    ''' stylesheet's CellFormats. It is cleared before and after each workbook export, so it only
    ''' holds colors from the workbook being written.
    ''' </summary>
    Dim StyleIds As New Dictionary(Of String, Integer)

    ''' <summary>
    ''' The header line is written only when there are headers, and each data row becomes one line;
    ''' every field passes through CsvField so that delimiters, quotes and line breaks survive.
    ''' </summary>
    Public Sub WriteCsvFile(ByVal file As String, ByVal sheet As IExcelSheet, Optional ByVal delimiter As Char = ";"c) Implements IExcelExporter.WriteCsvFile
        Dim output As New StringBuilder
        If sheet.Headers.Count > 0 Then
            output.AppendLine(String.Join(delimiter, sheet.Headers.Select(Function(h) CsvField(h, delimiter)).ToArray))
        End If
        For Each row As List(Of IExcelCell) In sheet.DataRows
            output.AppendLine(String.Join(delimiter, row.Select(Function(cell) CsvField(cell.Value, delimiter)).ToArray))
        Next
        Valvato.Core.IO.File.WriteTextFile(file, output.ToString, System.Text.Encoding.GetEncoding("ISO-8859-1"))
        output = Nothing
    End Sub

    ''' <summary>
    ''' Quotes a field only when it contains the delimiter, a double quote, CR or LF, doubling any
    ''' inner quotes. With ';', the value He said "hi" becomes "He said ""hi""" and a;b becomes
    ''' "a;b". Nothing is returned unchanged, and String.Join writes it as an empty field.
    ''' </summary>
    Private Function CsvField(ByVal value As String, ByVal delimiter As Char) As String
        If value Is Nothing Then Return value
        If value.IndexOf(delimiter) >= 0 OrElse value.IndexOf(""""c) >= 0 OrElse value.IndexOf(ControlChars.Cr) >= 0 OrElse value.IndexOf(ControlChars.Lf) >= 0 Then
            Return """" & value.Replace("""", """""") & """"
        End If
        Return value
    End Function

    ''' <summary>
    ''' Wraps the single sheet in a new workbook so that both overloads share one writing path.
    ''' </summary>
    Public Sub WriteExcelFile(ByVal file As String, ByVal sheet As IExcelSheet) Implements IExcelExporter.WriteExcelFile
        Dim wb As New ExcelWorkbook
        wb.Worksheets.Add(sheet)
        WriteExcelFile(file, wb)
    End Sub

    Public Sub WriteExcelFile(ByVal file As String, ByVal workbook As IExcelWorkbook) Implements IExcelExporter.WriteExcelFile
        Dim lColumnConfigurations As New List(Of Columns)
        ' Column layouts must be read before SpreadsheetDocument.Create replaces the file. If
        ' reading fails, the list keeps only the layouts collected so far and the export
        ' continues.
        If (IO.File.Exists(file)) Then
            Dim importer As New ExcelImporter
            Try
                Dim existingWorkbook As IExcelWorkbook = importer.ReadExcelFile(file)
                For Each lWorksheet As IExcelSheet In existingWorkbook.Worksheets
                    lColumnConfigurations.Add(lWorksheet.ColumnConfigurations)
                Next

            Catch ex As Exception
                ' Some error occured
            End Try
        End If
        Dim oSpreadsheetDocument As SpreadsheetDocument
        Try
            ' When the package cannot be created, for example because the file is locked, a
            ' message box is shown and nothing is written.
            oSpreadsheetDocument = SpreadsheetDocument.Create(file, SpreadsheetDocumentType.Workbook)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            Exit Sub
        End Try

        Using (oSpreadsheetDocument)
            Dim wbPart As WorkbookPart = oSpreadsheetDocument.AddWorkbookPart()
            wbPart.Workbook = New Workbook
            'stylesheet
            StyleIds.Clear()
            CreateStyleSheet(wbPart, workbook)

            Dim sheets As Sheets = oSpreadsheetDocument.WorkbookPart.Workbook.AppendChild(Of Sheets)(New Sheets())
            Dim sheetIndex = 0
            For Each lWorksheet As IExcelSheet In workbook.Worksheets


                ' Add a Worksheet Part to the Workbook Part.
                Dim wsPart As WorksheetPart = wbPart.AddNewPart(Of WorksheetPart)()
                Dim sheetData As New SheetData
                wsPart.Worksheet = New Worksheet(sheetData)

                ' Append a new worksheet and associate it with the workbook.
                Dim sheetId = 1
                Try
                    ' Max over an empty sequence throws InvalidOperationException, which sets
                    ' sheetId to 1 for the first sheet. Later sheets get one more than the current
                    ' maximum, giving 1, 2, 3.
                    sheetId = sheets.Elements(Of Sheet)().Select(Function(s) s.SheetId.Value).Max() + 1
                Catch ex As InvalidOperationException
                    ' thrown if Sheets does not contain any Sheet ...
                    sheetId = 1
                End Try

                ' Id is the relationship id that links the sheet entry to its worksheet part. A
                ' sheet without a name is called "Sheet" plus its id, for example Sheet2.
                Dim sheet As New Sheet() With {
                    .Id = oSpreadsheetDocument.WorkbookPart.GetIdOfPart(wsPart),
                    .SheetId = sheetId,
                    .Name = If(lWorksheet.SheetName, "Sheet" & sheetId)
                    }

                sheets.Append(sheet)

                'header row
                Dim rowIndex As UInt32 = 1
                ' The header row is always row 1, and it is appended even when there are no
                ' headers. Header cells are forced to text, so a numeric-looking header stays a
                ' string.
                Dim row As New Row With {
                    .RowIndex = rowIndex
                }

                sheetData.AppendChild(row)
                Dim columnIndex = 0
                For Each sHeader As String In lWorksheet.Headers
                    row.AppendChild(CreateCell(ColumnLetter(columnIndex), rowIndex, sHeader.ToString, True))
                    columnIndex += 1
                Next


                ' Preserved layouts are matched to sheets by position. If the old file had two
                ' sheets and the new workbook has three, the third sheet keeps no layout unless it
                ' already had its own.
                If lWorksheet.ColumnConfigurations Is Nothing AndAlso lColumnConfigurations.Count > 0 AndAlso lColumnConfigurations.Count - 1 >= sheetIndex Then
                    lWorksheet.ColumnConfigurations = lColumnConfigurations(sheetIndex)
                End If
                If lWorksheet.ColumnConfigurations IsNot Nothing Then
                    ' A cloned Columns element has no parent, so it can be inserted here even if
                    ' the original is attached elsewhere. The new worksheet has no
                    ' SheetFormatProperties, so InsertAfter gets a null reference and places the
                    ' columns first, ahead of SheetData.
                    Dim columnsCopy As Columns = lWorksheet.ColumnConfigurations.Clone
                    wsPart.Worksheet.InsertAfter(columnsCopy, wsPart.Worksheet.SheetFormatProperties)
                End If

                ' Data rows start at row 2, and the column counter restarts at 0 for each row.
                For Each dataRow As List(Of IExcelCell) In lWorksheet.DataRows
                    columnIndex = 0
                    rowIndex += 1
                    row = New Row With {
                        .RowIndex = rowIndex
                    }
                    sheetData.AppendChild(row)
                    For Each cell As IExcelCell In dataRow
                        ' Whether a cell is forced to text depends only on its column header
                        ' appearing in this list. For a column past the last header, the caught
                        ' ArgumentOutOfRangeException leaves bString False, so that cell may
                        ' become numeric.
                        Dim textColumnHeaders() As String = New String() {"Name", "Bezeichnung", "Quelle", "Op-Quelle", "Op-Senke", "Produktfamilie", "Teil-Nr./-Bezeichnung", "Behälter", "Transportmittel", "Flächentyp", "Layer", "Farbe", "Color", "Senke", "Source", "Sink", "Operation-Source", "Operation-Sink", "Product Part", "Container", "Conveyance", "Area type"}
                        Dim bString As Boolean = False
                        Try
                            bString = (textColumnHeaders.Contains(lWorksheet.Headers(columnIndex)))
                        Catch ex As ArgumentOutOfRangeException

                        End Try
                        Dim newCell As Cell = CreateCell(ColumnLetter(columnIndex), rowIndex, If(cell.Value, String.Empty), bString)
                        Try
                            If cell.Background IsNot Nothing Then
                                ' A color missing from StyleIds, such as an empty string that
                                ' CreateStyleSheet skips, throws here; the catch leaves the cell
                                ' at default format 0.
                                newCell.StyleIndex = StyleIds(cell.Background)
                            End If
                        Catch ex As Exception

                        End Try
                        row.AppendChild(newCell)
                        columnIndex += 1
                    Next
                Next

                sheetIndex += 1
                ' Each worksheet part is saved after its rows are complete, and the workbook is
                ' saved once after all sheets.
                wsPart.Worksheet.Save()
            Next


            wbPart.Workbook.Save()
            StyleIds.Clear()
        End Using
    End Sub

    ''' <summary>
    ''' Turns a zero-based column index into letters: 0 is A, 25 is Z. For 27, intDiv is 28 and
    ''' intMod is 1, which gives B. Then intDiv becomes CInt(27/26) = 1, intMod is 0, which gives A.
    ''' The loop then ends with "AB". The division always leaves k plus 1/26, so CInt rounds down to
    ''' k.
    ''' </summary>
    Private Function ColumnLetter(ByVal intCol As Integer) As String
        Dim intDiv As Integer = intCol + 1
        Dim strColLetter As String = String.Empty
        Dim intMod As Integer

        While (intDiv > 0)
            intMod = (intDiv - 1) Mod 26
            strColLetter = Convert.ToChar(65 + intMod).ToString() & strColLetter

            intDiv = CInt(((intDiv - intMod) / 26))
        End While

        Return strColLetter
    End Function

    Private Function CreateCell(ByVal header As String, ByVal index As UInteger, ByVal text As String, Optional ByVal forceDatatypeString As Boolean = False) As Cell
        ' A leading "=" marks a formula. Each "§" is replaced by the row number, so "=A§*2" in row
        ' 5 becomes A5*2, and CalculateCell asks for the formula to be recalculated.
        If text.IndexOf("=") = 0 Then
            text = text.Substring(1)
            Dim c As New Cell With {
                .DataType = CellValues.String
            }


            c.CellReference = header & Convert.ToString(index)
            c.CellFormula = New CellFormula(text.Replace("§", index.ToString))
            c.CellFormula.CalculateCell = True

            Return c
        Else
            Dim lValue As Double
            ' The invariant culture reads a comma as a group separator, so "1,5" parses here as
            ' 15. The second parse swaps commas for dots and gives 1.5. For "1,234.5" that swap
            ' gives "1.234.5", which fails; the catch then keeps 1234.5 from TryParse.
            Dim isNumericCell = Double.TryParse(text, System.Globalization.NumberStyles.Any, System.Globalization.NumberFormatInfo.InvariantInfo, lValue)

            Try
                If isNumericCell Then
                    lValue = Double.Parse(text.Replace(",", "."), System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture)
                End If
            Catch ex As Exception

            End Try
            Dim lCellDataType As CellValues
            ' Non-numeric text and forced-text cells are stored as inline strings, so no shared
            ' string table is needed.
            If isNumericCell And Not forceDatatypeString Then
                lCellDataType = CellValues.Number
            Else
                lCellDataType = CellValues.InlineString
            End If

            Dim valueCell As New Cell With {
                .DataType = lCellDataType
            }
            valueCell.CellReference = header & Convert.ToString(index)


            If lCellDataType = CellValues.Number Then
                ' Double.ToString uses the current culture, so a comma decimal separator is turned
                ' into the dot the file format expects: 1.5 printed as "1,5" is stored as "1.5".
                valueCell.CellValue = New CellValue(lValue.ToString.Replace(",", "."))
            ElseIf lCellDataType = CellValues.InlineString Then

                Dim inlineString As New InlineString()
                Dim t As New Text
                t.Text = text
                inlineString.AppendChild(t)
                valueCell.AppendChild(inlineString)

            End If

            Return valueCell
        End If
    End Function

    ''' <summary>
    ''' Builds one font, one border, one cell style format and two fills: none and gray125 at
    ''' indices 0 and 1. It then adds one solid fill and one cell format for each distinct non-empty
    ''' background and records each format's index in StyleIds.
    ''' </summary>
    Private Sub CreateStyleSheet(ByVal wbPart As WorkbookPart, ByVal workbook As IExcelWorkbook)
        ' Add the style part.
        Dim styleWorkbookPart As WorkbookStylesPart = wbPart.AddNewPart(Of WorkbookStylesPart)()
        styleWorkbookPart.Stylesheet = New Stylesheet()

        With styleWorkbookPart.Stylesheet

            ' Append font.
            .Fonts = New Fonts With {
                .Count = CType(1, UInt32Value),
                .KnownFonts = BooleanValue.FromBoolean(True)
            }

            With styleWorkbookPart.Stylesheet.Fonts
                .AppendChild(New Font(New FontSize() With {
                                         .Val = 11.0},
                                     New FontName() With {
                                         .Val = "Calibri"},
                                     New FontFamilyNumbering() With {
                                         .Val = 2},
                                     New FontScheme() With {
                                         .Val = FontSchemeValues.Minor}))
            End With

            ' Elements must be appended in the correct order to ensure openxml validity
            styleWorkbookPart.Stylesheet.Borders = New Borders
            styleWorkbookPart.Stylesheet.Borders.Count = 1UI
            styleWorkbookPart.Stylesheet.Borders.AppendChild(New Border(New LeftBorder, New RightBorder, New TopBorder, New BottomBorder, New DiagonalBorder))

            styleWorkbookPart.Stylesheet.CellStyleFormats = New CellStyleFormats
            styleWorkbookPart.Stylesheet.CellStyleFormats.Count = 1UI
            With styleWorkbookPart.Stylesheet.CellStyleFormats
                .AppendChild(New CellFormat With {
                    .NumberFormatId = 0,
                    .FontId = 0,
                    .FillId = 0,
                    .BorderId = 0
                             })
            End With

            'fills
            styleWorkbookPart.Stylesheet.Fills = New Fills(New DocumentFormat.OpenXml.OpenXmlElement() {
                New Fill(New DocumentFormat.OpenXml.OpenXmlElement() {
                    New PatternFill With {
                        .PatternType = PatternValues.None
                    }
                }),
                 New Fill(New DocumentFormat.OpenXml.OpenXmlElement() {
                    New PatternFill With {
                        .PatternType = PatternValues.Gray125
                    }
                })
            })

            ' formats
            Dim cellFormats As New CellFormats(New DocumentFormat.OpenXml.OpenXmlElement() {
                New CellFormat With {
                       .FormatId = 0,
                       .FontId = 0,
                       .FillId = 0,
                       .BorderId = 0
                }
            })
            cellFormats.Count = 1UI
            With cellFormats
                For Each lWorksheet As IExcelSheet In workbook.Worksheets
                    For Each row As List(Of IExcelCell) In lWorksheet.DataRows
                        For Each cell As IExcelCell In row
                            If Not String.IsNullOrEmpty(cell.Background) AndAlso Not StyleIds.ContainsKey(cell.Background) Then
                                Dim colorFill As Fill = New Fill(New DocumentFormat.OpenXml.OpenXmlElement() {
                                                New PatternFill(New DocumentFormat.OpenXml.OpenXmlElement() {
                                                    New ForegroundColor With {
                                                           .Rgb = New HexBinaryValue(cell.Background.Replace("#", ""))
                                                    }
                                                }) With {
                                                    .PatternType = PatternValues.Solid
                                                }
                                            })

                                ' Each new color appends a fill and then a format that points to
                                ' it. The first color, for example FF0000, gets fill 2 and format
                                ' 1, and the next distinct color gets fill 3 and format 2.
                                styleWorkbookPart.Stylesheet.Fills.AppendChild(Of Fill)(colorFill)
                                .AppendChild(Of CellFormat)(New CellFormat With {
                                        .FormatId = 0,
                                        .FontId = 0,
                                        .BorderId = 0,
                                        .FillId = styleWorkbookPart.Stylesheet.Fills.Elements(Of Fill).Count - 1,
                                        .ApplyFill = True
                                    })

                                StyleIds.Add(cell.Background, cellFormats.Elements(Of CellFormat).Count - 1)
                            End If
                        Next
                    Next
                Next
            End With

            ' Append the collection of cell formats.
            .Append(cellFormats)

            ' BuiltinId 0 ties this single cell style to the built-in normal style, and FormatId 0
            ' points it at the only cell style format.
            Dim leftCellStyle As New CellStyle() With {
                .Name = "Default",
                .FormatId = CType(0, UInt32Value),
                .BuiltinId = CType(0, UInt32Value)
            }


            Dim cellStyles As New CellStyles() With {
                .Count = CType(1, UInt32Value)
            }
            cellStyles.Append(leftCellStyle)

            ' Append the cell styles collection to the stylesheet.
            .Append(cellStyles)
            styleWorkbookPart.Stylesheet.Save()
        End With
    End Sub

End Class
