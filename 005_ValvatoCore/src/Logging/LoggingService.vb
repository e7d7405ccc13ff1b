' Appends timestamped debug lines to a log file named after the entry executable in the configured
' logging folder, each tagged with the entry assembly's version. Version parts are read once into
' shared properties, and the revision is zero-padded before writing.
Imports System.Reflection
Imports System.Globalization
Imports Valvato.Core.IO

Namespace Logging
    Public Class LoggingService
        Implements ILoggingService


        Public Shared Property Major As String = Assembly.GetEntryAssembly.GetName.Version.Major
        Public Shared Property Minor As String = Assembly.GetEntryAssembly.GetName.Version.Minor
        Public Shared Property Revision As String = Assembly.GetEntryAssembly.GetName.Version.MinorRevision


        Friend Shared Function RevisionFormatString(strInput As String) As String
            Dim erg = strInput
            ' Pads on the left until at least three characters, so "7" becomes "007"; "1234" stays
            ' unchanged.
            While Len(erg) < 3
                erg = "0" & erg
            End While
            Return erg
        End Function

        Friend Shared ReadOnly Property RevisionString As String
            Get
                Return RevisionFormatString(Revision)
            End Get
        End Property

        Public Sub WriteToLogFile(description As String, source As String) Implements ILoggingService.WriteToLogFile
            Try
                Dim pathLogFile = System.IO.Path.Combine(PublicSettingsProperty.Settings.LoggingPath, System.IO.Path.GetFileName(System.Reflection.Assembly.GetEntryAssembly.Location) & "_debug.log")
                ' Timestamps are UTC; WriteTextToFile appends, so each call adds one
                ' CRLF-terminated line, and any failure is swallowed.
                Dim strText = DateTime.UtcNow.ToString("dd.MM.yyyy HH:mm:ss.fff", CultureInfo.InvariantCulture) & " - " & description & " [" & source & "] Version: " & Major & "." & Minor & "." & RevisionString & vbCrLf
                Valvato.Core.IO.File.WriteTextToFile(pathLogFile, strText)
            Catch ex As Exception
            End Try
        End Sub
    End Class
End Namespace
