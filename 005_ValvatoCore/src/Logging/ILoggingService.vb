Namespace Logging
    ''' <summary>
    ''' Schreibt Meldungen in das Debug-Log der Anwendung.
    ''' </summary>
    Public Interface ILoggingService
        Sub WriteToLogFile(description As String, source As String)
    End Interface
End Namespace
