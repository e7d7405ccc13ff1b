Imports System.Globalization
Imports System.IO

''' <summary>
''' Die Einstellungen, die alle Teile der Anwendung lesen. Jede Eigenschaft ist setzbar, so dass ein Start oder ein
''' Test sie auf eigene Ordner richtet; ohne Zuweisung liegen die Pfade unter dem Anwendungsdatenordner des Benutzers.
''' </summary>
Public Class PublicSettingsProperty

    Private Shared _settings As PublicSettingsProperty

    ''' <summary>Die aktuell gültigen Einstellungen.</summary>
    Public Shared ReadOnly Property Settings As PublicSettingsProperty
        Get
            If _settings Is Nothing Then
                _settings = New PublicSettingsProperty
                ' Der Log-Ordner muss bestehen: WriteTextToFile legt keinen Ordner an.
                Directory.CreateDirectory(_settings.LoggingPath)
            End If
            Return _settings
        End Get
    End Property

    ''' <summary>Verwirft gesetzte Werte; der nächste Zugriff auf <see cref="Settings"/> liefert die Vorgaben.</summary>
    Public Shared Sub Reset()
        _settings = Nothing
    End Sub

    ''' <summary>Anwendungsdatenordner (AppData\Roaming\Valvato\visTABLEtouch).</summary>
    Public Property VttAppDataPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Valvato", "visTABLEtouch")
    ''' <summary>Installationsordner der Anwendung.</summary>
    Public Property VttApplicationPath As String = AppDomain.CurrentDomain.BaseDirectory
    Public Property LoggingPath As String = Path.Combine(VttAppDataPath, "log")
    Public Property LocalModelRepoPath As String = Path.Combine(VttAppDataPath, "models")
    Public Property ModelRepoPaths As New List(Of String)
    Public Property WavefrontPath As String = Path.Combine(VttAppDataPath, "lib", "WaveFrontObject")
    Public Property WrlPath As String = Path.Combine(VttAppDataPath, "lib", "wrl")
    Public Property VssPath As String = Path.Combine(VttAppDataPath, "vss")
    Public Property CultureInfo As CultureInfo = CultureInfo.CurrentUICulture
    ''' <summary>Adresse, an die Fehlerberichte als JSON gesendet werden.</summary>
    Public Property BugReportUrl As String = "https://www.support-portal.example/bugreport"

End Class
