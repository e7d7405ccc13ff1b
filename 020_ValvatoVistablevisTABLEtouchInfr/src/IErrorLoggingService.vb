''' <summary>
''' Nachverfolgen von nicht rekonstruierbaren Ausnahmefehlern ins Logfile
''' </summary>
Public Interface IErrorLoggingService
    ''' <summary>
    ''' Both arguments are plain strings. No severity or exception object is passed.
    ''' </summary>
    Sub WriteToLogFile(ByVal description As String, source As String)
End Interface
