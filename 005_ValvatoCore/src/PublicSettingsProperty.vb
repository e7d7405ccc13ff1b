Imports System.Globalization
Imports System.IO

''' <summary>
''' The settings every part of the application reads. Each property is settable, so a start or a
''' test can point it at folders of its own; unassigned, the paths lie under the user's application-data folder.
''' The settings file (<see cref="SettingsFile"/>) is read when the instance is made: a value it names replaces the default.
''' </summary>
Public Class PublicSettingsProperty

    Private Shared _settings As PublicSettingsProperty

    ''' <summary>The settings currently in effect.</summary>
    Public Shared ReadOnly Property Settings As PublicSettingsProperty
        Get
            If _settings Is Nothing Then
                _settings = New PublicSettingsProperty
                If File.Exists(SettingsFile) Then
                    Using reader = File.OpenRead(SettingsFile)
                        _settings = New Xml.Serialization.XmlSerializer(GetType(PublicSettingsProperty)).Deserialize(reader)
                    End Using
                End If
                ' The log folder must exist: WriteTextToFile creates no folder.
                Directory.CreateDirectory(_settings.LoggingPath)
            End If
            Return _settings
        End Get
    End Property

    ''' <summary>settings.xml in the application-data folder: a &lt;PublicSettingsProperty&gt; element with one element per property it sets.</summary>
    Public Shared ReadOnly Property SettingsFile As String
        Get
            Return Path.Combine(New PublicSettingsProperty().VttAppDataPath, "settings.xml")
        End Get
    End Property

    ''' <summary>Drops assigned values; the next access to <see cref="Settings"/> reads the settings file again.</summary>
    Public Shared Sub Reset()
        _settings = Nothing
    End Sub

    ''' <summary>Application-data folder (AppData\Roaming\Valvato\visTABLEtouch).</summary>
    Public Property VttAppDataPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Valvato", "visTABLEtouch")
    ''' <summary>Installation folder of the application.</summary>
    Public Property VttApplicationPath As String = AppDomain.CurrentDomain.BaseDirectory
    Public Property LoggingPath As String = Path.Combine(VttAppDataPath, "log")
    Public Property LocalModelRepoPath As String = Path.Combine(VttAppDataPath, "models")
    Public Property ModelRepoPaths As New List(Of String)
    Public Property WavefrontPath As String = Path.Combine(VttAppDataPath, "lib", "WaveFrontObject")
    Public Property WrlPath As String = Path.Combine(VttAppDataPath, "lib", "wrl")
    Public Property VssPath As String = Path.Combine(VttAppDataPath, "vss")
    <Xml.Serialization.XmlIgnore>
    Public Property CultureInfo As CultureInfo = CultureInfo.CurrentUICulture
    ''' <summary>Address bug reports are sent to as JSON.</summary>
    Public Property BugReportUrl As String = "https://www.support-portal.example/bugreport"

End Class
