' Turns .wrl files into .obj files in the configured Wavefront folder by passing paired input and
' output path lists to Modeloptimizer.Manager, and relays its progress through ProgressPercent.
' One shared instance is reached through GetInstance. ConvertFiles cleans each chosen input with
' RemoveBom and moves existing outputs aside as ".old" files. It then runs the conversion and
' restores or deletes each set-aside file depending on whether a new output appeared. Log keeps
' the message from the last early exit or exception.
Imports Valvato.Core
Imports System.IO

''' <summary> Converter from VRML to Wavefront OBJ files </summary>
Public Class Converter
    Private Shared _conv As Converter
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Creates the shared instance on first read and returns that same object on later reads.
    ''' </summary>
    Public Shared ReadOnly Property GetInstance() As Converter
        Get
            If _conv Is Nothing Then
                _conv = New Converter
            End If
            Return _conv
        End Get
    End Property

    Public Event ProgressPercent(value As Integer)
    ''' <summary>
    ''' Rewrites the file only when its first byte is 0xEF or either of its last two lines contains
    ''' "dummy". Every exception is swallowed, so a file that cannot be read is left unchanged.
    ''' </summary>
    Private Sub RemoveBom(filePath As String)
        Try
            If Not File.Exists(filePath) Then Return

            'determine if bom is in there
            Dim bomIn As Boolean
            Using rdr As New BinaryReader(New StreamReader(filePath).BaseStream)
                ' For an empty file, ReadBytes returns an empty array, so indexing it throws and
                ' the outer Catch ends the method.
                Dim singleByte As Byte = rdr.ReadBytes(1)(0)
                If singleByte = &HEF Then bomIn = True
            End Using

            'determine if dummy line is in there
            Dim lineIn As Boolean
            Dim lines = File.ReadLines(filePath).Reverse().Take(2)
            For Each l In lines
                If l.Contains("dummy") Then
                    lineIn = True
                    Exit For
                End If
            Next

            'create tmp file without the first 3 bytes
            If (bomIn OrElse lineIn) Then
                ' StreamReader detects and skips a UTF-8 BOM, and this StreamWriter writes UTF-8
                ' without one, which is how the rewrite drops the BOM. Blank lines are dropped
                ' too, and every kept line ends with CRLF.
                Using wrt As New StreamWriter(Path.ChangeExtension(filePath, ".tmp"))
                    Using rdr As New StreamReader(filePath)
                        While Not rdr.EndOfStream
                            Dim line = rdr.ReadLine()
                            If Not String.IsNullOrEmpty(line) AndAlso line.Trim() <> "dummy" Then
                                wrt.Write(line & vbCrLf)
                            End If
                        End While
                    End Using
                End Using

                'replace
                Try
                    File.Delete(filePath)
                    File.Move(Path.ChangeExtension(filePath, ".tmp"), filePath)
                Catch ex As Exception

                End Try
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private _log As String
    Private _progressHooked As Boolean
    Public Function ConvertFiles(Optional inFilesGiven As List(Of String) = Nothing) As Tuple(Of Integer, String)
        _log = ""

        ' Because the instance is shared, this flag keeps repeated calls from attaching duplicate
        ' relays to the manager's event.
        If Not _progressHooked Then
            AddHandler Modeloptimizer.Manager.ConversionProgress, Sub(percent As Integer)
                                                                          RaiseEvent ProgressPercent(percent)
                                                                      End Sub
            _progressHooked = True
        End If


        Dim outDir As String = PublicSettingsProperty.Settings.WavefrontPath
        If (Not Directory.Exists(outDir)) Then
            Try
                Directory.CreateDirectory(outDir)
            Catch ex As Exception
                _log = ex.ToString()
                Return Tuple.Create(0, "")
            End Try
        End If


        Dim inFiles As List(Of String) = New List(Of String)()
        Dim outFiles As List(Of String) = New List(Of String)()

        'if input files are given: use those as input
        If inFilesGiven IsNot Nothing Then
            inFiles = inFilesGiven
            For Each inFile As String In inFiles
                RemoveBom(inFile)
                ' The output name comes from the input's base name, so two inputs with the same
                ' base name map to one output.
                Dim outFile As String = Path.Combine(outDir, Path.GetFileNameWithoutExtension(inFile) & ".obj")
                outFiles.Add(outFile)
            Next
            'else use all the files that are not converted yet
        Else
            Dim files As String() = Directory.GetFiles(PublicSettingsProperty.Settings.WrlPath, "*.wrl", SearchOption.TopDirectoryOnly)
            If (files.Count() = 0) Then
                _log = "no wrl files found"
                Return Tuple.Create(0, "")
            End If
            For Each infile As String In files
                Dim outFile As String = Path.Combine(outDir, Path.GetFileNameWithoutExtension(infile) & ".obj")

                ' Existing non-empty outputs are skipped, while zero-length outputs count as
                ' unconverted and are redone.
                If (Not File.Exists(outFile)) Then
                    RemoveBom(infile)
                    inFiles.Add(infile)
                    outFiles.Add(outFile)
                Else
                    Dim fi As New FileInfo(outFile)
                    If (fi.Length = 0) Then
                        RemoveBom(infile)
                        inFiles.Add(infile)
                        outFiles.Add(outFile)
                    End If
                End If
            Next

        End If


        'if there are no files given or needed to convert
        If inFiles.Count = 0 Then
            _log = "infiles count=0"
            Return Tuple.Create(0, _log)
        End If

        ' Earlier outputs are set aside, so only files written by this run count as converted; a
        ' set-aside file is put back where its conversion fails.
        For Each outFile As String In outFiles
            If File.Exists(outFile) Then
                ' Clears any stale backup first, because File.Move fails when the target already
                ' exists.
                File.Delete(outFile & ".old")
                File.Move(outFile, outFile & ".old")
            End If
        Next

        Dim logs As String = ""

        Try
            ' Outputs are paired with inputs by index.
            logs = Modeloptimizer.Manager.ConvertByFileExtension(inFiles, outFiles)
        Catch ex As Exception
            _log = ex.ToString()
            For Each outFile As String In outFiles
                If File.Exists(outFile & ".old") AndAlso Not File.Exists(outFile) Then File.Move(outFile & ".old", outFile)
            Next
            ' On an exception, every input is reported as failed.
            Return Tuple.Create(inFiles.Count, _log)
        End Try


        Dim failedCount As Integer = 0
        Dim succCount As Integer = 0
        'checking if result files exist. if not add to failedCount
        For Each resultFile As String In outFiles
            ' Success is judged by whether this run wrote the .obj.
            If (Not File.Exists(resultFile)) Then
                ' For example, with three outputs of which one is missing, failedCount is 1 and
                ' succCount is 2, so the call returns (1, logs).
                If File.Exists(resultFile & ".old") Then File.Move(resultFile & ".old", resultFile)
                logs &= vbCrLf & "failed: " & resultFile
                failedCount += 1
            Else
                File.Delete(resultFile & ".old")
                succCount += 1
            End If
        Next


        'succCount represets number of result files

        logs &= vbCrLf & "number of files converted: " & succCount

        ' The first item is the failure count, not the number converted.
        Return Tuple.Create(failedCount, logs)
    End Function

    ''' <summary>
    ''' Normal completion leaves this empty unless the "infiles count=0" exit was taken.
    ''' </summary>
    Public ReadOnly Property Log As String
        Get
            Return _log
        End Get
    End Property
End Class
