Imports System.Net
Imports System.Threading
Imports Valvato.Core
Imports Valvato.Core.IO

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class CoreTests

    ''' <summary>
    ''' xUnit creates a new instance for each test, so each test gets its own empty temporary
    ''' folder.
    ''' </summary>
    Private ReadOnly dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath, "coretests", Guid.NewGuid.ToString)).FullName

    Public Sub New()
        ' Settings is one shared instance, so each test redirects its log folder here; the
        ' assembly attribute turns off parallel runs so tests do not overwrite each other's paths.
        PublicSettingsProperty.Settings.LoggingPath = Directory.CreateDirectory(Path.Combine(dir, "log")).FullName
    End Sub

    <Fact>
    Public Sub ZipFolderListVerifyExtractReplaceRead()
        System.IO.File.WriteAllText(Path.Combine(dir, "a.txt"), "alpha")
        System.IO.File.WriteAllText(Path.Combine(dir, "b.txt"), "beta")
        Dim out = Directory.CreateDirectory(Path.Combine(dir, "out")).FullName
        ' Writes x.zip into the out folder from the two files.
        Assert.True(Zip.ZipFiles(New List(Of String) From {Path.Combine(dir, "a.txt"), Path.Combine(dir, "b.txt")}, "x.zip", out))
        Dim archive = Path.Combine(out, "x.zip")
        ' Sorting first makes the check independent of the entry order in the archive.
        Assert.Equal({"a.txt", "b.txt"}, Zip.ContentList(archive).OrderBy(Function(s) s).ToArray)
        ' An empty text means the archive passed verification.
        Assert.Equal("", Zip.VerifyArchive(archive, False))
        Assert.True(Zip.DecompressOneEntry(archive, out, "b.txt"))
        Assert.Equal("beta", System.IO.File.ReadAllText(Path.Combine(out, "b.txt")))
        System.IO.File.WriteAllText(Path.Combine(dir, "a.txt"), "gamma")
        ' After a.txt is rewritten the entry is replaced; a count of 2 afterwards shows it was not
        ' added a second time.
        Assert.True(Zip.AddAndReplaceOneEntry(archive, Path.Combine(dir, "a.txt")))
        Assert.Equal("gamma", Zip.ReadContent(archive, "a.txt"))
        Assert.Equal(2, Zip.ContentList(archive).Count)
    End Sub

    <Fact>
    Public Sub DecompressArchiveWithFolderEntries()
        Dim archive = Path.Combine(dir, "f.zip")
        ' The "sub/" entry is an explicit folder entry with no content, which the extraction
        ' methods must handle.
        Using z = Compression.ZipFile.Open(archive, Compression.ZipArchiveMode.Create)
            z.CreateEntry("sub/")
            Using w As New StreamWriter(z.CreateEntry("sub/c.txt").Open())
                w.Write("gamma")
            End Using
        End Using
        ' Full extraction is expected to create the sub folder from the entry paths.
        Assert.True(Zip.DecompressFile(archive, Path.Combine(dir, "all")))
        Assert.Equal("gamma", System.IO.File.ReadAllText(Path.Combine(dir, "all", "sub", "c.txt")))
        Assert.True(Zip.DecompressOneEntry(archive, Path.Combine(dir, "one"), "sub/c.txt"))
        Assert.True(System.IO.File.Exists(Path.Combine(dir, "one", "sub", "c.txt")))
        ' An entry name not in the archive is expected to give False rather than throw.
        Assert.False(Zip.DecompressOneEntry(archive, Path.Combine(dir, "one"), "none.txt"))
    End Sub

    <Fact>
    Public Sub VerifyArchiveRejectsMissingAndBrokenFiles()
        Assert.Equal("file is empty or was not found", Zip.VerifyArchive(Path.Combine(dir, "none.zip"), False))
        System.IO.File.WriteAllText(Path.Combine(dir, "bad.zip"), "no zip")
        Assert.NotEqual("", Zip.VerifyArchive(Path.Combine(dir, "bad.zip"), False))
        ' The failure is expected to be logged to zip.log under the LoggingPath set in the
        ' constructor.
        Assert.True(System.IO.File.Exists(Path.Combine(dir, "log", "zip.log")))
    End Sub

    <Fact>
    Public Sub FileHelpers()
        Dim p = Path.Combine(dir, "t.txt")
        Assert.True(Valvato.Core.IO.File.WriteTextFile(p, "123456789"))
        Assert.Equal("123456789", Valvato.Core.IO.File.ReadTextFile(p))
        ' CBF43926 is the standard CRC-32 check value for the text "123456789".
        Assert.Equal("CBF43926", Valvato.Core.IO.File.CalculateCrc32(p))
        Dim q = Path.Combine(dir, "u.txt")
        System.IO.File.WriteAllText(q, "123456789")
        Assert.False(Valvato.Core.IO.File.FilesAreDifferent(p, q))
        System.IO.File.WriteAllText(q, "12345678")
        ' One byte shorter makes the files count as different.
        Assert.True(Valvato.Core.IO.File.FilesAreDifferent(p, q))
        ' t.txt exists, so the next free name is expected to be t_1.txt; v.txt does not exist and
        ' is expected back unchanged.
        Assert.Equal("t_1.txt", Valvato.Core.IO.File.NextFileOnlyNameNotUsed(p))
        Assert.Equal("v.txt", Valvato.Core.IO.File.NextFileOnlyNameNotUsed(Path.Combine(dir, "v.txt")))
    End Sub

    <Fact>
    Public Sub DebugLogIsWrittenUnderLoggingPath()
        Dim ls As New Logging.LoggingService
        ls.WriteToLogFile("hello log", "CoreTests")
        ' Single also asserts that exactly one debug log was written.
        Dim logs = Directory.GetFiles(Path.Combine(dir, "log"), "*_debug.log")
        Assert.Contains("hello log [CoreTests]", System.IO.File.ReadAllText(logs.Single))
    End Sub

    <Fact>
    Public Sub CancellableProcessEndsOrIsCancelled()
        ' Runs through /bin/sh, so this test needs a Unix-like system; exit code 0 gives True and
        ' any other code False.
        Assert.True(Utils.ProcessUtils.StartCancellableProcess("/bin/sh", "-c ""exit 0""", New CancellationTokenSource))
        Assert.False(Utils.ProcessUtils.StartCancellableProcess("/bin/sh", "-c ""exit 3""", New CancellationTokenSource))
        ' The token cancels after 500 ms, long before sleep 30 ends, so False is expected from the
        ' cancellation.
        Dim cts As New CancellationTokenSource(500)
        Assert.False(Utils.ProcessUtils.StartCancellableProcess("/bin/sleep", "30", cts))
    End Sub

    <Fact>
    Public Sub SearchFilterScoresKeywords()
        ' The double space in the pattern is expected to be ignored; a full case-insensitive match
        ' scores 7, a partial match 1 and no match 0.
        Dim f As New SearchFilter With {.Pattern = "foo  bar"}
        Assert.Equal(7, f.Score("Foo bar"))
        Assert.Equal(1, f.Score("xfoo"))
        Assert.Equal(0, f.Score("nothing"))
    End Sub

    <Fact>
    Public Sub WebRequestAgainstLocalServer()
        ' A random port between 18000 and 18999 makes a clash with other listeners less likely.
        Dim port = 18000 + New Random().Next(1000)
        Using listener As New HttpListener
            listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
            listener.Start()
            ' The server answers exactly one request and echoes the User-Agent it received.
            Dim server = Tasks.Task.Run(Sub()
                                      Dim ctx = listener.GetContext()
                                      Dim body = Text.Encoding.UTF8.GetBytes("OK " & ctx.Request.UserAgent)
                                      ctx.Response.OutputStream.Write(body, 0, body.Length)
                                      ctx.Response.Close()
                                  End Sub)
            Assert.Equal("OK tester", Net.MyWebRequest("http://127.0.0.1:" & port & "/", "tester"))
            ' Waiting lets an exception inside the server task surface as a test failure.
            server.Wait()
        End Using
        ' Nothing listens on port 1, so the request is expected to throw.
        Assert.ThrowsAny(Of Exception)(Function() Net.MyWebRequest("http://127.0.0.1:1/", "tester"))
    End Sub

End Class
