''' <summary>
''' Lazily creates one shared instance. Each message is written to modeloptimizer.log in the
''' configured logging folder, prefixed with the current local date and time and ended by a newline.
''' Any exception during the write is swallowed, so it never reaches the caller.
''' </summary>
Public Class Logger

#Region "Singleton"
    Private Shared _logger As Logger
    Friend Shared Function Instance() As Logger
        If _logger Is Nothing Then
            _logger = New Logger
        End If
        Return _logger
    End Function

    Private Sub New()
    End Sub
#End Region

    Friend Sub Write(message As String)
        Try
            Core.IO.File.WriteTextToFile(IO.Path.Combine(Core.PublicSettingsProperty.Settings.LoggingPath, "modeloptimizer.log"), Date.Now.ToString & " " & message & vbNewLine)
        Catch ex As Exception
            ' do nothing
        End Try
    End Sub
End Class
