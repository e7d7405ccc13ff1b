''' <summary>
''' The WPF application VtlConverter runs as (Converter.FailWithCode ends it through
''' Application.Current.Shutdown); it runs Converter.Run on the command line and exits with
''' Environment.ExitCode: 0, 1 (conversion failed) or 2 (version or meta data precondition).
''' </summary>
Public Class App
    Inherits System.Windows.Application

    <STAThread>
    Public Shared Sub Main(args As String())
        Dim app As New App
        AddHandler app.Startup, Sub()
                                    Converter.Run(args)
                                    app.Shutdown()
                                End Sub
        app.Run()
    End Sub

End Class
