''' <summary>
''' Bereitstellen von Exportfunktionen für das Layout
''' </summary>
Public Interface ILayoutExportService

    ''' <summary>
    ''' Resolution is a Double that defaults to 300.
    ''' </summary>
    Sub ExportAsJPG(fileName As String, Optional Resolution As Double = 300)

End Interface
