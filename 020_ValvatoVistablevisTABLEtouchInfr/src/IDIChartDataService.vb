Imports System.Windows.Media.Imaging
Imports Valvato.Logix.Model

''' <summary>
''' Datenbereitstellung für alle DI-chart-Aufgaben: Flowtracking, ChartExport 
''' (auch Buchführung über die rufende Seite und Server-Kommunikation für den Export)
''' und dass eine Komponenete eine DIChart unterstützt an sich
''' </summary>
Public Interface IDIChartDataService

    Inherits ILegacyDialog

    Sub TrackingShot(flowId As String)
    Sub TrackingShotCancel()

    ''' <summary>
    ''' The rendered chart and its CSV text are passed together in one call.
    ''' </summary>
    Sub Export(rtb As RenderTargetBitmap, csvContent As String)
    Sub Shutdown()

    '' <summary>
    'Anzeigedaten dem Client zum Anzeigen zur Verfügung stellen
    '' </summary>
    ReadOnly Property ProductionProgram() As ProductionProgram
    Sub MarkFlow(flowId As String, flowSourceId As String, flowSinkId As String)
    Sub UnmarkFlow(flowId As String)
    Sub NotifyTrackingShotFinished()

    ''' <summary>
    ''' A delegate property, not an event, so only one handler is held. Assigning replaces it, and
    ''' it may be Nothing.
    ''' </summary>
    Delegate Sub SelectFlowDelegate(flowID As String)
    Property SelectFlow As SelectFlowDelegate

End Interface
