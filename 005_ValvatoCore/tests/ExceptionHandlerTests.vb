Imports System.Net
Imports System.Web.Script.Serialization
Imports Valvato.Core
Imports Valvato.Core.ExceptionHandling

Public Class ExceptionHandlerTests

    ''' <summary>
    ''' Each test instance gets its own log folder.
    ''' </summary>
    Private ReadOnly logDir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath, "handlertests", Guid.NewGuid.ToString)).FullName

    Public Sub New()
        PublicSettingsProperty.Settings.LoggingPath = logDir
        ' Keeps the exception handling from restarting the test process.
        GlobalRestartBehaviour.RestartDisabled = True
    End Sub

    ''' <summary>
    ''' Throwing and catching gives the outer exception a stack trace; the chain has three levels.
    ''' </summary>
    Private Shared Function Nested() As Exception
        Try
            Throw New InvalidOperationException("outer", New IOException("middle", New ArgumentException("inner")))
        Catch ex As Exception
            Return ex
        End Try
    End Function

    <Fact>
    Public Sub DetailsListTheWholeChain()
        Dim details = BugReporter.DetailsFromException(Nested(), "VisioVersion=16")
        ' Item2 counts the inner exceptions, so three levels give 2 and a single exception gives
        ' 0.
        Assert.Equal(2, details.Item2)
        ' (?s) lets the dot match line breaks, so the pattern checks the order across lines:
        ' outer, marker 1, middle, marker 2, inner, then the info last.
        Assert.Matches("(?s)InvalidOperationException: outer.*inner exception 1.*IOException: middle.*inner exception 2.*ArgumentException: inner.*VisioVersion=16", details.Item1)
        Assert.Equal(0, BugReporter.DetailsFromException(New Exception("x"), Nothing).Item2)
    End Sub

    <Fact>
    Public Sub LogExceptionWritesTheErrorLog()
        ExceptionHandler.GetInstance.LogException(Nested())
        Assert.Contains("ArgumentException: inner", System.IO.File.ReadAllText(Path.Combine(logDir, "error.log")))
    End Sub

    <Fact>
    Public Sub ReportIsPostedOnceAsJson()
        ' A random port between 19000 and 19999, with BugReportUrl pointed at the local listener.
        Dim port = 19000 + New Random().Next(1000)
        PublicSettingsProperty.Settings.BugReportUrl = "http://127.0.0.1:" & port & "/report"
        Dim received As New List(Of Dictionary(Of String, Object))
        Using listener As New HttpListener
            listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
            listener.Start()
            ' The server takes only one request, so the second call can pass only if the repeated
            ' details are recognised without a POST.
            Dim server = Threading.Tasks.Task.Run(Sub()
                                            Dim ctx = listener.GetContext()
                                            Using r As New StreamReader(ctx.Request.InputStream)
                                                received.Add(New JavaScriptSerializer().Deserialize(Of Dictionary(Of String, Object))(r.ReadToEnd))
                                            End Using
                                            ctx.Response.Close()
                                        End Sub)
            ' sendEmail is False below, so only Layout should reach the server.
            Dim infos As New Dictionary(Of String, String) From {{"Email", "a@b.example"}, {"Layout", "hall 1"}}
            Dim ex = Nested()
            Assert.True(BugReporter.ReportBugOnceJson(ex, infos, False, False, "crashed on save", 2))
            ' Waiting ensures the first report is recorded before the second call and the
            ' assertions.
            server.Wait()
            Assert.True(BugReporter.ReportBugOnceJson(ex, infos, False, False, "again", 2))
        End Using
        Dim report = received.Single
        Assert.Equal("crashed on save", report("comment"))
        Assert.Equal(2, report("importance"))
        ' sendUserName was False, so the user field is expected to be empty.
        Assert.Equal("", report("user"))
        ' The serializer returns nested objects as dictionaries of String to Object.
        Dim shown = DirectCast(report("infos"), Dictionary(Of String, Object))
        Assert.Equal({"Layout"}, shown.Keys.ToArray)
        Assert.Contains("IOException: middle", CStr(report("details")))
    End Sub

End Class
