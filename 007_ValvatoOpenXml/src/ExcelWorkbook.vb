''' <summary>
''' simple implementation of ExcelWorkbook
''' </summary>
''' <remarks></remarks>
Public Class ExcelWorkbook
    Implements IExcelWorkbook

    ''' <summary>
    ''' Starts with an empty list, so importers can add sheets directly.
    ''' </summary>
    Public Sub New()
        Worksheets = New List(Of IExcelSheet)
    End Sub

    Public Property Worksheets As List(Of IExcelSheet) Implements IExcelWorkbook.Worksheets

End Class
