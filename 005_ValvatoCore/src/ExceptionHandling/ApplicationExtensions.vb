Imports System.IO
Imports System.Reflection

''' <summary>
''' Facts about the running application that the exception handling needs.
''' </summary>
Public NotInheritable Class ApplicationExtensions

    Private Sub New()
    End Sub

    ''' <summary>The assembly's build date: the last change of its file.</summary>
    Public Shared Function GetBuildDate(assembly As Assembly) As Date
        Return System.IO.File.GetLastWriteTime(assembly.Location)
    End Function

    ''' <summary>Company name from the AssemblyCompany attribute, "" without the attribute.</summary>
    Public Shared Function GetCompanyName(assembly As Assembly) As String
        Dim company = assembly.GetCustomAttribute(Of AssemblyCompanyAttribute)()
        Return If(company Is Nothing, "", company.Company)
    End Function

    ''' <summary>The user's local application-data folder for this application (LocalAppData\Company); created if missing.</summary>
    Public Shared Function GetLocalUserAppDataPath() As String
        Dim entry = If(Assembly.GetEntryAssembly(), Assembly.GetExecutingAssembly())
        Return Directory.CreateDirectory(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), GetCompanyName(entry))).FullName
    End Function

End Class

''' <summary>
''' Turns off, for the whole process, that the exception handling restarts the application or the updater.
''' </summary>
Public NotInheritable Class GlobalRestartBehaviour

    Private Sub New()
    End Sub

    Public Shared Property RestartDisabled As Boolean

End Class
