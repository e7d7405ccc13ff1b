Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports DF_sskt = DocumentFormat.OpenXml.Spreadsheet.SharedStringTable
Imports DrawingA = DocumentFormat.OpenXml.Drawing

''' <summary>
''' handles Excel import
''' </summary>
''' <remarks></remarks>
Public Class ExcelImporter
    Implements IExcelImporter

    ''' <summary>
    ''' Matches the first run of letters in a cell reference, which is its column part. It is
    ''' compiled once and shared by all calls.
    ''' </summary>
    Private regex As New Regex("[A-Za-z]+", RegexOptions.Compiled)

    Public Function ReadExcelFile(file As String) As IExcelWorkbook Implements IExcelImporter.ReadExcelFile

        Dim excelData As New ExcelWorkbook

        ' FileShare.ReadWrite lets the workbook be read while another program still has it
        ' open for writing. The package itself is opened read-only.
        Using spreadsheetStream As New FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)

            Using spreadsheetDocument As SpreadsheetDocument = SpreadsheetDocument.Open(spreadsheetStream, False)

                Dim workbookPart As WorkbookPart = spreadsheetDocument.WorkbookPart

                Dim workbookStylesPart As WorkbookStylesPart
                Dim stylesheet As Stylesheet
                Dim cellFormats As CellFormats = Nothing

                Dim sharedStrings As New Dictionary(Of Integer, String)

                ' Workbook guaranties that cells with type "string" only contain
                ' an index to the SharedStringTable
                If Not workbookPart.SharedStringTablePart Is Nothing AndAlso
                    Not workbookPart.SharedStringTablePart.SharedStringTable Is Nothing AndAlso
                    Not workbookPart.SharedStringTablePart.SharedStringTable.ChildElements Is Nothing Then

                    ' Keys are zero-based positions in the shared string table, which is what
                    ' a shared-string cell stores as its value. InnerText joins the text of
                    ' all runs of a rich-text entry.
                    Dim index As Integer = 0
                    For Each sharedStringItem As OpenXmlElement In workbookPart.SharedStringTablePart.SharedStringTable.ChildElements
                        sharedStrings.Add(index, sharedStringItem.InnerText)
                        index += 1
                    Next
                End If

                ' cellFormats stays Nothing when the workbook has no styles. The colour lookup
                ' below then fails and falls into its Catch.
                workbookStylesPart = workbookPart.WorkbookStylesPart
                If Not workbookStylesPart Is Nothing Then
                    stylesheet = workbookStylesPart.Stylesheet
                    If Not stylesheet Is Nothing Then
                        cellFormats = stylesheet.CellFormats
                    End If
                End If

                Dim sheetCollection As IEnumerable(Of Sheet) =
                    workbookPart.Workbook.Descendants(Of Sheet)()

                ' Sheets are taken in workbook order, and each worksheet becomes one entry in
                ' Worksheets. A chart sheet holds no cells and is skipped.
                For Each sheet As Sheet In sheetCollection
                    If Not TypeOf workbookPart.GetPartById(sheet.Id) Is WorksheetPart Then Continue For
                    Dim tmpExcelSheet As New ExcelSheet

                    tmpExcelSheet.SheetName = sheet.Name

                    ' worksheet
                    Dim worksheet As Worksheet =
                        CType(workbookPart.GetPartById(sheet.Id), WorksheetPart) _
                            .Worksheet

                    tmpExcelSheet.ColumnConfigurations = worksheet.Descendants(Of Columns)().FirstOrDefault

                    ' Only rows present in the XML are listed, so skipped row numbers produce
                    ' no empty rows. The first listed row is the header even when it is not
                    ' row 1.
                    Dim rowList As List(Of Row) =
                        worksheet.Elements(Of SheetData)().First().Elements(Of Row)().ToList

                    If rowList.Count > 0 Then
                        'first line are the headers
                        Dim row As Row = rowList(0)
                        ' Header cells go through the same gap filling, so Headers(n) belongs
                        ' to column n + 1.
                        Dim headerEnumerator As IEnumerator(Of Cell) = GetCellEnumerator(row)
                        While headerEnumerator.MoveNext
                            Dim cell As Cell = headerEnumerator.Current

                            Dim content As String = GetCellData(cell, sharedStrings).Trim
                            tmpExcelSheet.Headers.Add(content)

                        End While

                    End If

                    ' the remaining lines are data
                    If rowList.Count > 1 Then

                        ' Each data row is added before it is filled, so a row without cells
                        ' still appears as an empty list.
                        For i = 1 To rowList.Count - 1
                            Dim rowCells As New List(Of IExcelCell)
                            tmpExcelSheet.DataRows.Add(rowCells)
                            Dim row As Row = rowList(i)
                            Dim cellEnumerator As IEnumerator(Of Cell) = GetCellEnumerator(row)
                            Dim index As Integer = 0
                            While cellEnumerator.MoveNext
                                index += 1
                                Dim cell As Cell = cellEnumerator.Current
                                Dim content As String = GetCellData(cell, sharedStrings).Trim

                                ' Any failure while resolving the colour, such as a missing
                                ' fill, pattern fill or foreground colour, drops the colour
                                ' and keeps the value.
                                If Not cell.StyleIndex Is Nothing Then
                                    Try
                                        Dim cellFormat As CellFormat = cellFormats.ElementAt(CInt(cell.StyleIndex.Value))


                                        ' FillId is a position in the stylesheet's Fills list,
                                        ' just as StyleIndex is a position in CellFormats.
                                        Dim backgroundColor As ForegroundColor = CType(workbookStylesPart.Stylesheet.Fills.ChildElements(CInt(cellFormat.FillId.Value)), Fill).PatternFill.ForegroundColor

                                        Dim argbColor As String
                                        ' A theme colour is looked up by its position in the
                                        ' theme's colour scheme. A scheme entry without an RGB
                                        ' hex value throws here and ends in the Catch.
                                        If backgroundColor.Rgb Is Nothing AndAlso
                           Not backgroundColor.Theme Is Nothing Then
                                            Dim themeColor As DrawingA.Color2Type = workbookPart.ThemePart.Theme.ThemeElements.ColorScheme.ChildElements(CInt(backgroundColor.Theme.Value))
                                            ' The "FF" alpha prefix gives the same eight-digit
                                            ' ARGB form as an Rgb value, so scheme value 00B050
                                            ' becomes FF00B050.
                                            argbColor = "FF" & themeColor.RgbColorModelHex.Val.ToString
                                        Else
                                            argbColor = backgroundColor.Rgb
                                        End If

                                        ' With neither Rgb nor Theme set, argbColor is Nothing and
                                        ' ToString throws, so such cells end up without a
                                        ' colour.
                                        rowCells.Add(New ExcelCell(content, argbColor.ToString))
                                        Continue While
                                    Catch ex As Exception
                                        rowCells.Add(New ExcelCell(content))
                                    End Try
                                Else

                                    rowCells.Add(New ExcelCell(content))
                                End If

                            End While

                        Next

                    End If

                    excelData.Worksheets.Add(tmpExcelSheet)
                Next
            End Using
        End Using
        Return excelData
    End Function

    Public Function ReadCsvFile(file As String, Optional withHeader As Boolean = True, Optional delimiter As Char = ";") As IExcelSheet _
    Implements IExcelImporter.ReadCsvFile
        Dim excelSheet As New ExcelSheet
        ' The given encoding is Encoding.Default, the system's ANSI code page.
        Using reader As New Microsoft.VisualBasic.FileIO.TextFieldParser(file, Encoding.Default)
            reader.TextFieldType = Microsoft.VisualBasic.FileIO.FieldType.Delimited
            reader.SetDelimiters(delimiter)


            ' When withHeader is False, the first line is read as data like any other line.
            If withHeader Then
                Try
                    ' On an empty file ReadFields returns Nothing, and the For Each then fails
                    ' into the wrapping Catch below.
                    Dim headerfields As String() = reader.ReadFields

                    For Each hField As String In headerfields
                        excelSheet.Headers.Add(hField)
                    Next

                Catch ex As Microsoft.VisualBasic.FileIO.MalformedLineException
                    ' MalformedLineException passes through unwrapped, so callers can still
                    ' catch it by type and read its LineNumber.
                    Throw ex
                Catch ex As Exception
                    Throw New Exception("ExcelImporter.ReadCsvFile failed at reader.ReadFields " +
                                      "at reading header, details: " + ex.Message, ex)
                End Try
            End If

            While Not reader.EndOfData
                Dim currentFields As List(Of String) = New List(Of String)

                Try
                    ' Lines may have different field counts, and nothing pads them to the
                    ' header width. Blank lines are skipped by the parser.
                    currentFields.AddRange(reader.ReadFields)
                Catch ex As Microsoft.VisualBasic.FileIO.MalformedLineException
                    Throw ex
                Catch ex As Exception
                    Throw New Exception("ExcelImporter.ReadCsvFile failed at reader.ReadFields " +
                            "at reading data, details: " + ex.Message, ex)
                End Try

                excelSheet.DataRows.Add(ExcelCell.FromString(currentFields))

            End While

        End Using
        Return excelSheet
    End Function

    ''' <summary>
    ''' without a string dictionary data type of cell must be string
    ''' </summary>
    ''' <param name="cell">the cell</param>
    ''' <param name="dict">dictionary containing the string data</param>
    ''' <returns></returns>
    Private Function GetCellData(cell As Cell, dict As Dictionary(Of Integer, String)) As String
        Dim cellValue As String
        ' If the cell represents an integer number, you're done. 
        ' For dates, this code returns the serialized value that 
        ' represents the date. For shared strings, the code 
        ' looks up the corresponding value in the shared string  
        ' table.
        If Not cell.DataType Is Nothing Then
            ' A shared-string index missing from dict throws KeyNotFoundException. This
            ' includes every shared-string cell when the workbook has no shared string table.
            Select Case cell.DataType.Value
                'data type is set to string
                Case CellValues.SharedString

                    ' For shared strings, look up the value in the 
                    ' shared strings table.
                    Dim strID As Integer = CInt(cell.CellValue.Text)

                    ' get string from dictionary based on CellValue
                    cellValue = dict(strID)

                Case CellValues.InlineString
                    ' An inline string keeps its text in its own child element rather than in
                    ' CellValue, so InnerText is used, joining all runs.
                    cellValue = If(cell.CellValue Is Nothing, cell.InnerText, cell.CellValue.Text)
                Case Else
                    ' Numbers and booleans come back as stored text without number formatting,
                    ' for example "1" for True.
                    cellValue = If(cell.CellValue Is Nothing, cell.InnerText, cell.CellValue.Text)
            End Select

        Else
            ' The blank gap cells from GetCellEnumerator land here and give "".
            cellValue = If(cell.CellValue Is Nothing, cell.InnerText, cell.CellValue.Text)
        End If
        Return cellValue
    End Function

    Public Function GetColumnName(cellReference As String) As String

        ' Match all the leading letters in the Reference
        Dim match As Match = regex.Match(cellReference)
        ' For "AB12" this is "AB". A reference without letters gives "".
        Return match.Value
    End Function

    ''' <summary>
    ''' Given just the column name (no row index), it will return the one based column index
    ''' (ie. A is 1, Z is 26 and AA is 27).
    ''' </summary>
    ''' <param name="columnName">Column Name (ie. A or AB)</param>
    ''' <returns>One based column index</returns>
    Public Function GetColumnIndexFromName(columnName As String) As System.Nullable(Of Integer)

        ' base26(ish)
        ' Example: "AB" is 2 * 1 + 1 * 26 = 28. Only capital letters map to 1 to 26, and an
        ' empty name gives 0.
        Dim number As Integer = 0
        Dim pow As Integer = 1
        For i As Integer = columnName.Length - 1 To 0 Step -1
            number += (Convert.ToInt32(columnName(i)) - Convert.ToInt32(Char.Parse("A")) + 1) * pow
            pow *= 26
        Next
        Return number
    End Function

    ''' <summary>
    ''' iterator to descendant cells of given row, filling empty cells too
    ''' </summary>
    ''' <param name="row"></param>
    ''' <returns></returns>
    Private Iterator Function GetCellEnumerator(row As Row) As IEnumerator(Of Cell)
        ' Missing cells between present ones are yielded as blank cells, so position matches
        ' column. Cells in A and D yield A, blank, blank, D. Columns after the last present
        ' cell are not padded, so a row can be shorter than the header.
        Dim nextColumn = 1

        For Each cell As Cell In row.Descendants(Of Cell)()
            Dim cellColumnName As String = GetColumnName(cell.CellReference)

            Dim cellColumnIndex As Integer = GetColumnIndexFromName(cellColumnName).Value
            While nextColumn < cellColumnIndex
                Dim emptyCell As New Cell
                ' The blank cell has no DataType and empty text, so GetCellData returns ""
                ' without touching the shared strings.
                emptyCell.DataType = Nothing
                emptyCell.CellValue = New CellValue(String.Empty)
                Yield emptyCell
                nextColumn += 1
            End While
            Yield cell
            nextColumn += 1
        Next
    End Function

End Class
