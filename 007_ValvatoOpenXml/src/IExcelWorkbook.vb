''' <summary>
''' Public interface representing an Excel workbook
''' </summary>
''' <remarks>simple and rough implementation of a workbook</remarks>
Public Interface IExcelWorkbook
    ''' <summary>
    ''' all worksheets in the Excel workbook
    ''' </summary>
    ''' <value>all worksheets in the Excel workbook</value>
    ''' <returns>all worksheets in the Excel workbook</returns>
    ''' <remarks></remarks>
    Property Worksheets As List(Of IExcelSheet)
End Interface
