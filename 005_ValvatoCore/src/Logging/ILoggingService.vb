Namespace Logging
    ''' <summary>
    ''' Writes messages to the application's debug log.
    ''' </summary>
    Public Interface ILoggingService
        Sub WriteToLogFile(description As String, source As String)
    End Interface
End Namespace
