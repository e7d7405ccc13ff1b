''' <summary>
''' Public interface for a module for Excel import
''' </summary>
''' <remarks>simple and rough implementation of an ExcelImporter</remarks>
Public Interface IExcelImporter
    ''' <summary>
    ''' reads 'file' and returns an <see cref="ExcelWorkbook">ExcelWorkbook</see>
    ''' </summary>
    ''' <param name="file">full path of the Excel file to be read</param>
    ''' <returns>an <see cref="ExcelWorkbook">ExcelWorkbook</see></returns>
    ''' <remarks></remarks>
    Function ReadExcelFile(file As String) As IExcelWorkbook

    ''' <summary>
    ''' reads 'file' and returns its content in an <see cref="ExcelSheet">ExcelSheet</see>
    ''' </summary>
    ''' <param name="file">full path of the csv file to be read</param>
    ''' <param name="withHeader">if the first line contains column names, then withHeader must be True</param>
    ''' <param name="delimiter">(optional) delimiter of the csv data (default should be ';')</param>
    ''' <returns>an <see cref="ExcelSheet">ExcelSheet</see></returns>
    ''' <remarks></remarks>
    Function ReadCsvFile(file As String, Optional withHeader As Boolean = True, Optional delimiter As Char = ";") As IExcelSheet

End Interface
