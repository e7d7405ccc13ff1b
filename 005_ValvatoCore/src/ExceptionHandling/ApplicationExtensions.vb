Imports System.IO
Imports System.Reflection

''' <summary>
''' Angaben über die laufende Anwendung, die die Fehlerbehandlung braucht.
''' </summary>
Public NotInheritable Class ApplicationExtensions

    Private Sub New()
    End Sub

    ''' <summary>Build-Datum der Assembly: die letzte Änderung ihrer Datei.</summary>
    Public Shared Function GetBuildDate(assembly As Assembly) As Date
        Return System.IO.File.GetLastWriteTime(assembly.Location)
    End Function

    ''' <summary>Firmenname aus dem AssemblyCompany-Attribut, "" ohne Attribut.</summary>
    Public Shared Function GetCompanyName(assembly As Assembly) As String
        Dim company = assembly.GetCustomAttribute(Of AssemblyCompanyAttribute)()
        Return If(company Is Nothing, "", company.Company)
    End Function

    ''' <summary>Lokaler Anwendungsdatenordner des Benutzers für diese Anwendung (LocalAppData\Firma); wird angelegt.</summary>
    Public Shared Function GetLocalUserAppDataPath() As String
        Dim entry = If(Assembly.GetEntryAssembly(), Assembly.GetExecutingAssembly())
        Return Directory.CreateDirectory(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), GetCompanyName(entry))).FullName
    End Function

End Class

''' <summary>
''' Schaltet für den ganzen Prozess ab, dass die Fehlerbehandlung die Anwendung oder den Updater neu startet.
''' </summary>
Public NotInheritable Class GlobalRestartBehaviour

    Private Sub New()
    End Sub

    Public Shared Property RestartDisabled As Boolean

End Class
