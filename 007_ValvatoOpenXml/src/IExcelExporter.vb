''' <summary>
''' Public interface for a module for Excel export
''' </summary>
''' <remarks>only c# code style classes should really implement this interface</remarks>
Public Interface IExcelExporter

    ''' <summary>
    ''' writes the content of <see cref="ExcelSheet">ExcelSheet</see> to new file 'file'
    ''' </summary>
    ''' <param name="file">full path of the csv-file</param>
    ''' <param name="sheet"><see cref="ExcelSheet">ExcelSheet</see> to be written to file</param>
    ''' <param name="delimiter">(optional) delimiter of the csv data (default should be ';')</param>
    ''' <remarks></remarks>
    Sub WriteCsvFile(file As String, sheet As IExcelSheet, Optional delimiter As Char = ";")

    ''' <summary>
    ''' writes the content of <see cref="ExcelSheet">ExcelSheet</see> to new file 'file'
    ''' </summary>
    ''' <param name="file">full path of the new Excel file</param>
    ''' <param name="sheet"><see cref="ExcelSheet">ExcelSheet</see> to be written to file</param>
    ''' <remarks></remarks>
    Sub WriteExcelFile(file As String, sheet As IExcelSheet)

    ''' <summary>
    ''' writes the content of <see cref="ExcelWorkbook">ExcelWorkbook</see> to new file 'file'
    ''' </summary>
    ''' <param name="file">full path of the new Excel file</param>
    ''' <param name="workbook"><see cref="ExcelWorkbook">ExcelWorkbook</see> to be written to file</param>
    ''' <remarks></remarks>
    Sub WriteExcelFile(file As String, workbook As IExcelWorkbook)



End Interface
