Imports Valvato.OpenXml

''' <summary>
''' These tests write sheets with ExcelExporter, read them back with ExcelImporter, and inspect the
''' written package with the OpenXml SDK.
''' </summary>
Public Class OpenXmlTests

    ''' <summary>
    ''' A new folder per test instance keeps each test's files apart.
    ''' </summary>
    Private ReadOnly dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath, "openxmltests", Guid.NewGuid.ToString)).FullName

    <Fact>
    Public Sub WriteExcelAndReadItBack()
        Dim sheet As New ExcelSheet With {.SheetName = "Data", .Headers = New List(Of String) From {"Name", "Qty", "Double"}}
        ' A background given as FF00B050 reads back with a leading #, the decimal comma of 2,5
        ' reads back as 2.5, and § in a formula stands for the cell's own row.
        sheet.DataRows.Add(New List(Of IExcelCell) From {New ExcelCell("Pallet", "FF00B050"), New ExcelCell("2,5"), New ExcelCell("=B§*2")})
        sheet.DataRows.Add(ExcelCell.FromString({"Box", "4", "=B§*2"}))
        Dim file = Path.Combine(dir, "out.xlsx")
        Dim exporter As IExcelExporter = New ExcelExporter
        exporter.WriteExcelFile(file, sheet)

        Dim book = New ExcelImporter().ReadExcelFile(file)
        Dim read = book.Worksheets.Single
        Assert.Equal({"Name", "Qty", "Double"}, read.Headers.ToArray)
        Assert.Equal("Pallet", read.DataRows(0)(0).Value)
        Assert.Equal("#FF00B050", read.DataRows(0)(0).Background)
        Assert.Equal("2.5", read.DataRows(0)(1).Value)
        Assert.Equal("Box", read.DataRows(1)(0).Value)
        Using doc = DocumentFormat.OpenXml.Packaging.SpreadsheetDocument.Open(file, False)
            ' Headers fill row 1, so § becomes 2 in the first data row and 3 in the second, giving
            ' B2*2 and B3*2.
            Dim formulas = doc.WorkbookPart.WorksheetParts.Single.Worksheet.Descendants(Of DocumentFormat.OpenXml.Spreadsheet.CellFormula).Select(Function(f) f.Text).ToArray
            Assert.Equal({"B2*2", "B3*2"}, formulas)
        End Using
    End Sub

    <Fact>
    Public Sub ReadExcelSkipsChartSheetBesideWorksheet()
        Dim file = Path.Combine(dir, "chart.xlsx")
        Call New ExcelExporter().WriteExcelFile(file, New ExcelSheet With {.SheetName = "Data", .Headers = New List(Of String) From {"Name"}})
        Using doc = DocumentFormat.OpenXml.Packaging.SpreadsheetDocument.Open(file, True)
            ' The chart sheet needs both a part and a Sheet entry linked to it by relationship id
            ' before the workbook lists it.
            Dim chart = doc.WorkbookPart.AddNewPart(Of DocumentFormat.OpenXml.Packaging.ChartsheetPart)()
            chart.Chartsheet = New DocumentFormat.OpenXml.Spreadsheet.Chartsheet()
            doc.WorkbookPart.Workbook.Sheets.AppendChild(New DocumentFormat.OpenXml.Spreadsheet.Sheet With {.Name = "Chart1", .SheetId = 2UI, .Id = doc.WorkbookPart.GetIdOfPart(chart)})
        End Using
        ' Only the worksheet comes back, and the chart sheet is not read as data.
        Assert.Equal({"Data"}, New ExcelImporter().ReadExcelFile(file).Worksheets.Select(Function(w) w.SheetName).ToArray)
    End Sub

    <Fact>
    Public Sub WriteCsvAndReadItBack()
        Dim sheet As New ExcelSheet With {.Headers = New List(Of String) From {"source", "sink", "qty"}}
        sheet.DataRows.Add(ExcelCell.FromString({"A", "B", "12"}))
        Dim file = Path.Combine(dir, "out.csv")
        Call New ExcelExporter().WriteCsvFile(file, sheet)
        Dim read = New ExcelImporter().ReadCsvFile(file)
        Assert.Equal({"source", "sink", "qty"}, read.Headers.ToArray)
        Assert.Equal({"A", "B", "12"}, read.DataRows.Single.Select(Function(c) c.Value).ToArray)
        ' With False, the header line is read as a data row, so two rows come back.
        Dim noHeader = New ExcelImporter().ReadCsvFile(file, False)
        Assert.Equal(2, noHeader.DataRows.Count)
    End Sub

    <Fact>
    Public Sub WriteCsvQuotesValuesWithDelimiterOrQuote()
        Dim sheet As New ExcelSheet With {.Headers = New List(Of String) From {"name", "qty"}}
        ' A value holding the delimiter and quotes must be quoted on write and come back
        ' unchanged.
        sheet.DataRows.Add(ExcelCell.FromString({"Box; large ""XL""", "2"}))
        Dim file = Path.Combine(dir, "quoted.csv")
        Call New ExcelExporter().WriteCsvFile(file, sheet)
        Assert.Equal({"Box; large ""XL""", "2"}, New ExcelImporter().ReadCsvFile(file).DataRows.Single.Select(Function(c) c.Value).ToArray)
    End Sub

End Class
