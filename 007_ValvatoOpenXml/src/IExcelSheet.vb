Imports DocumentFormat.OpenXml.Spreadsheet

''' <summary>
''' Public interface representing an Excel worksheet
''' </summary>
''' <remarks>simple and rough implementation of a worksheet</remarks>
Public Interface IExcelSheet

    ''' <summary>
    ''' configuration of coulumn properties like column width
    ''' </summary>
    ''' <value>configuration of coulumn properties</value>
    ''' <returns>configuration of coulumn properties</returns>
    ''' <remarks></remarks>
    Property ColumnConfigurations As Columns

    ''' <summary>
    ''' contains the header cells
    ''' </summary>
    ''' <value>header cells</value>
    ''' <returns>header cells</returns>
    ''' <remarks></remarks>
    Property Headers As List(Of String)
    ''' <summary>
    ''' all data in IExcelCell-rows
    ''' </summary>
    ''' <value>all data in IExcelCell-rows</value>
    ''' <returns>all data in IExcelCell-rows</returns>
    ''' <remarks></remarks>
    Property DataRows As List(Of List(Of IExcelCell))

    ''' <summary>
    ''' the name of the sheet as seen in Excel
    ''' </summary>
    ''' <value>the name of the sheet as seen in Excel</value>
    ''' <returns>the name of the sheet as seen in Excel</returns>
    ''' <remarks></remarks>
    Property SheetName As String
End Interface
