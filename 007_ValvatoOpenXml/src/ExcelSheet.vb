' Holds one worksheet as plain data: its name, header texts, rows of cells and column settings.
' The constructor starts Headers and DataRows as empty lists, so readers can add to them directly.
Imports DocumentFormat.OpenXml.Spreadsheet

''' <summary>
''' simple implementation of ExcelSheet
''' </summary>
''' <remarks></remarks>
Public Class ExcelSheet
    Implements IExcelSheet

    Public Sub New()
        Headers = New List(Of String)
        DataRows = New List(Of List(Of IExcelCell))
    End Sub

    Public Property Headers As List(Of String) _
        Implements IExcelSheet.Headers

    Public Property DataRows As List(Of List(Of IExcelCell)) _
        Implements IExcelSheet.DataRows

    Public Property SheetName As String _
        Implements IExcelSheet.SheetName

    Public Property ColumnConfigurations As Columns _
        Implements IExcelSheet.ColumnConfigurations

End Class
