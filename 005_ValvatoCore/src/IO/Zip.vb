Imports System.IO
Imports System.IO.Compression

Namespace IO
''' <summary>
''' Holds shared helpers only; the private constructor stops instances from being created.
''' </summary>
Public NotInheritable Class Zip
    Private Sub New()

    End Sub

    ''' <summary>
    ''' Shared by all callers. Every method except ReadContent clears it on entry, so it only
    ''' reflects the most recent call.
    ''' </summary>
    Private Shared _lastException As Exception
    Public Shared ReadOnly Property GetLastError As Exception
        Get
            Return _lastException
        End Get
    End Property

    ''' <summary>
    ''' checks if a zip archive is readable and could be opened.
    ''' If this test succeeded it is no guarantee that zip file is not corrupt.
    ''' Chance is low to recognize a partly downloaded file as downloaded completly.
    ''' But no better option exists. One possible check is the file size;
    ''' that would be a hassle but gives 100% integrity.
    ''' </summary>
    ''' <param name="fullPath">full path to the archive</param>
    ''' <param name="performDataCrcCheck">currently not used</param>
    ''' <returns>empty string if successful, otherwise error message</returns>
    Public Shared Function VerifyArchive(fullPath As String, performDataCrcCheck As Boolean) As String
        ' An empty string means success, so callers must test for "" rather than for Nothing.
        _lastException = Nothing
        Const verificationSucceeded As String = ""
        If fullPath Is Nothing OrElse Not System.IO.File.Exists(fullPath) Then Return "file is empty or was not found"

        Try
            ' Opening only reads the archive's central directory and no entry data is
            ' decompressed. A file cut off inside entry data can still pass this check.
            Using zip As ZipArchive = ZipFile.OpenRead(fullPath)
            End Using
        Catch ex As InvalidDataException
            _lastException = ex
            WriteToLogFile(ex.ToString, System.Reflection.MethodBase.GetCurrentMethod().Name)
            Return ex.ToString
        Catch ex As Exception
            _lastException = ex
            WriteToLogFile(ex.ToString, System.Reflection.MethodBase.GetCurrentMethod().Name)
            Return ex.ToString
        End Try
        Return verificationSucceeded
    End Function

    ''' <summary>
    ''' adds a file as entry to the archive and replaces an existing entry of the same name;
    ''' creates the archive if it does not exist
    ''' </summary>
    Public Shared Function AddAndReplaceOneEntry(fullPath As String, entryFullPath As String, Optional entryName As String = "") As Boolean
        _lastException = Nothing
        If Not System.IO.File.Exists(entryFullPath) Then Return False
        ' Only one leading "\" is removed. For example, "\a\b.txt" becomes "a\b.txt".
        If entryName.Length > 0 AndAlso entryName.Substring(0, 1) = "\" Then entryName = entryName.Substring(1) 'real zip archive does not have "\" at the beginning of the entry name
        Dim targetEntryName As String
        Try
            'If entryName Is provided, use it, otherwise use the filename of the entryFullPath
            targetEntryName = entryName
            ' A whitespace-only entryName also falls back to the source file name.
            If targetEntryName.Trim.Length = 0 Then targetEntryName = Path.GetFileName(entryFullPath)

            'If fullPath does not exist, create the archive with this one entry.
            If Not System.IO.File.Exists(fullPath) Then
                ' Create mode is used here because the archive does not exist yet.
                Using zip As ZipArchive = ZipFile.Open(fullPath, ZipArchiveMode.Create)
                    zip.CreateEntryFromFile(entryFullPath, targetEntryName)
                End Using
                Return True
            End If

            'Add entry
            Using zip As ZipArchive = ZipFile.Open(fullPath, ZipArchiveMode.Update)
                'to replace this entry, remove it
                For i As Int32 = zip.Entries.Count To 1 Step -1
                    Dim entry As ZipArchiveEntry = zip.Entries(i - 1)
                    If entry.FullName = targetEntryName Then entry.Delete()
                Next

                ' Add the entry
                zip.CreateEntryFromFile(entryFullPath, targetEntryName)
            End Using
        Catch ex As InvalidDataException
            _lastException = ex
            WriteToLogFile(ex.ToString, System.Reflection.MethodBase.GetCurrentMethod().Name)
            Return False
        Catch ex As Exception
            _lastException = ex
            WriteToLogFile(ex.ToString, System.Reflection.MethodBase.GetCurrentMethod().Name)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' overwrites existing files 
    ''' </summary>
    ''' <param name="destinationDirectory">directory to extract to; created if it does not exist</param>
    ''' <param name="exclude">skips files with that have exclude in the file name</param>
    Public Shared Function DecompressFile(fullPath As String, destinationDirectory As String, Optional exclude As String = "") As Boolean
        'http://www.dotnetperls.com/ziparchiveentry
        _lastException = Nothing
        ' The destination directory is created before the archive is opened, so it can exist even
        ' when opening fails.
        If Not Directory.Exists(destinationDirectory) Then
            Try
                Directory.CreateDirectory(destinationDirectory)
            Catch ex As Exception
                _lastException = ex
                WriteToLogFile(ex.ToString, System.Reflection.MethodBase.GetCurrentMethod().Name)
                Return False
            End Try
        End If
        Try
            Using zip As ZipArchive = ZipFile.OpenRead(fullPath)
                For Each entry As ZipArchiveEntry In zip.Entries
                    ' Matched against entry.Name, the file part only, with a case-sensitive
                    ' Contains. A folder in an entry's path does not trigger exclusion.
                    If Not (String.IsNullOrWhiteSpace(exclude)) AndAlso (entry.Name.Contains(exclude)) Then ' filter folders / files
                    Else
                        ' Throws IOException for entries that resolve outside
                        ' destinationDirectory. The catch turns that into False.
                        Dim entryDestination As String = EntryDestinationPath(destinationDirectory, entry.FullName)
                        Directory.CreateDirectory(Path.GetDirectoryName(entryDestination)) 'create the directory for the file
                        ' Any exception ends the loop. Files already extracted stay on disk.
                        If entry.Name.Length > 0 Then entry.ExtractToFile(entryDestination, True) ' creates the file, overwrite if exists.
                    End If
                Next
            End Using
        Catch ex As InvalidDataException
            _lastException = ex
            WriteToLogFile(ex.ToString, System.Reflection.MethodBase.GetCurrentMethod().Name)
            Return False
        Catch ex As Exception
            _lastException = ex
            WriteToLogFile(ex.ToString, System.Reflection.MethodBase.GetCurrentMethod().Name)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Retrieves all files in a zip file as list
    ''' </summary>
    ''' <param name="fullPath">full path to archive</param>
    ''' <returns>a list with all entries (including folder)</returns>
    Public Shared Function ContentList(fullPath As String) As List(Of String)
        _lastException = Nothing
        Dim fileNames As New List(Of String)
        ' Always returns a list and never Nothing. It is empty when the file is missing or cannot
        ' be read.
        If (fullPath Is Nothing OrElse Not System.IO.File.Exists(fullPath)) Then Return fileNames
        Try
            Using zip As ZipArchive = ZipFile.OpenRead(fullPath)
                For Each entry As ZipArchiveEntry In zip.Entries
                    ' FullName keeps folder parts, and folder entries appear with their trailing
                    ' "/".
                    fileNames.Add(entry.FullName)
                Next
            End Using
        Catch ex As InvalidDataException
            _lastException = ex
            WriteToLogFile(ex.ToString, System.Reflection.MethodBase.GetCurrentMethod().Name)
            Return fileNames
        Catch ex As Exception
            _lastException = ex
            WriteToLogFile(ex.ToString, System.Reflection.MethodBase.GetCurrentMethod().Name)
            Return fileNames
        End Try
        Return fileNames
    End Function
    ''' <summary>
    ''' Extracts one entry without decompressing the whole file
    ''' </summary>
    ''' <param name="fullPath">full path to the archive </param>
    ''' <param name="destinationDirectory">relative or full path to extract</param>
    ''' <param name="entryFullName">entry to extract</param>
    ''' <param name="destinationFileName">file name to use for destination file (else entry file name)</param>
    Public Shared Function DecompressOneEntry(fullPath As String, destinationDirectory As String, entryFullName As String, Optional destinationFileName As String = "") As Boolean
        _lastException = Nothing
        Try
            Using zip As ZipArchive = ZipFile.OpenRead(fullPath)
                For Each entry As ZipArchiveEntry In zip.Entries
                    If entry.FullName = entryFullName Then
                        ' The directory is created only once a matching entry is found.
                        If Not Directory.Exists(destinationDirectory) Then
                            Try
                                Directory.CreateDirectory(destinationDirectory)
                            Catch ex As Exception
                                _lastException = ex
                                WriteToLogFile(ex.ToString, System.Reflection.MethodBase.GetCurrentMethod().Name)
                                Return False
                            End Try
                        End If
                        Dim destination As String
                        If destinationFileName.Trim.Length > 0 Then
                            ' An explicit file name goes straight into destinationDirectory. Only
                            ' the entry's own path is checked by EntryDestinationPath.
                            destination = Path.Combine(destinationDirectory, destinationFileName)
                        Else
                            destination = EntryDestinationPath(destinationDirectory, entry.FullName)
                            Directory.CreateDirectory(Path.GetDirectoryName(destination))
                        End If

                        entry.ExtractToFile(destination, True)
                        ' Only the first entry with this FullName is extracted.
                        Return True
                    End If
                Next
                Return False
            End Using
        Catch ex As InvalidDataException
            _lastException = ex
            WriteToLogFile(ex.ToString, System.Reflection.MethodBase.GetCurrentMethod().Name)
            Return False
        Catch ex As Exception
            _lastException = ex
            WriteToLogFile(ex.ToString, System.Reflection.MethodBase.GetCurrentMethod().Name)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' We have an array of files and would like to compress them into one file 
    ''' We can use a generic list of type string to pass as many files as we wish. One more source creating flexibility. 
    ''' To pass our generic list, we need to define our method to accept it
    ''' </summary>
    ''' <param name="inputFiles">The inputFiles parameter corresponds to the files we want to compress passed through as a generic list of string variables. </param>
    ''' <param name="basePaths">When adding files to the compressed file we will need to define a base path. 
    ''' This is the part removed from the fully qualified file name to create a relative file system. 
    ''' If not provided this defaults to just the directory part of the file name. </param>
    ''' <remarks>If we like, we can pass a second generic list of strings that provides a solid file system base path when we do not want to use the fully qualified file names. The reason for that is to support web applications like the file upload sample and other applications where we do not want the full file system except for our web site folder being made available to the zip file</remarks>
    Public Shared Function ZipFiles(inputFiles As List(Of String), targetFileName As String, targetDirectory As String, Optional basePaths As List(Of String) = Nothing) As Boolean
        ' Check that the base paths match the files
        _lastException = Nothing
        If Not basePaths Is Nothing AndAlso inputFiles.Count <> basePaths.Count Then
            _lastException = New ArgumentException("given files and base paths do not match")
            WriteToLogFile("given files and base paths do not match", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End If

        ' Make sure we remove any existing versions of the compressed file
        Dim newZipFileName As String = Path.Combine(targetDirectory, targetFileName)
        ' ZipFile.Open in Create mode fails when the file already exists, so any previous archive
        ' is deleted first.
        If System.IO.File.Exists(newZipFileName) Then
            Try
                System.IO.File.Delete(newZipFileName)
            Catch ex As Exception
                _lastException = ex
                WriteToLogFile(ex.ToString, System.Reflection.MethodBase.GetCurrentMethod().Name)
                Return False
            End Try
        End If

        Try
            Using zip As System.IO.Compression.ZipArchive = System.IO.Compression.ZipFile.Open(newZipFileName, ZipArchiveMode.Create)
                Dim i As Integer
                Dim currentBasePath As String = ""
                For Each inputFile As String In inputFiles
                    Try
                        ' Throws when basePaths is Nothing or shorter than inputFiles. The catch
                        ' then falls back to the file's own directory.
                        currentBasePath = basePaths(i)
                    Catch
                        currentBasePath = Path.GetDirectoryName(inputFile)
                    End Try
                    ' The trailing separator makes the cut below leave a relative name. For example,
                    ' base "C:\data" becomes "C:\data\" (8 chars), and "C:\data\sub\a.txt" gives
                    ' entry "sub\a.txt".
                    If Right(currentBasePath, 1) <> Path.DirectorySeparatorChar Then
                        currentBasePath &= Path.DirectorySeparatorChar
                    End If
                    If System.IO.File.Exists(inputFile) Then
                        Dim entryName As String = inputFile
                        Try
                            ' If the base path is longer than the file path, Right throws and the
                            ' entry keeps the full input path as its name.
                            entryName = Right(inputFile, inputFile.Length - currentBasePath.Length)
                        Catch

                        End Try
                        zip.CreateEntryFromFile(inputFile, entryName)
                    End If
                    ' Advances even for skipped missing files, so basePaths stays aligned with
                    ' inputFiles.
                    i += 1
                Next
            End Using
        Catch ex As Exception
            _lastException = ex
            WriteToLogFile(ex.ToString, System.Reflection.MethodBase.GetCurrentMethod().Name)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' returns the string content of the entry name withing the zipFile.
    ''' </summary>
    ''' <param name="zipFile">the zip file, to read the file from</param>
    ''' <param name="entryName">the entry name to read from</param>
    Public Shared Function ReadContent(zipFile As String, entryName As String) As String
        Dim val As String = ""
        Try
            Using archive As System.IO.Compression.ZipArchive = System.IO.Compression.ZipFile.OpenRead(zipFile)
                ' Matches entry.Name, not FullName, so the first entry with that file name in any
                ' folder is read. With no match, FirstOrDefault gives Nothing, the call throws,
                ' and "" is returned.
                val = New String(New System.IO.StreamReader(archive.Entries.Where(Function(x) x.Name.Equals(entryName, StringComparison.InvariantCulture)).FirstOrDefault.Open, System.Text.Encoding.UTF8).ReadToEnd.ToArray)
            End Using
        Catch ex As Exception
            _lastException = ex
            WriteToLogFile(ex.ToString, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
        Return val
    End Function

    Private Shared Function EntryDestinationPath(destinationDirectory As String, entryFullName As String) As String
        ' The trailing separator stops a sibling such as "C:\out2" from passing the prefix test
        ' for "C:\out".
        Dim baseFull As String = Path.GetFullPath(destinationDirectory)
        If Not baseFull.EndsWith(Path.DirectorySeparatorChar.ToString) Then baseFull &= Path.DirectorySeparatorChar
        Dim target As String = Path.GetFullPath(Path.Combine(baseFull, entryFullName))
        ' For example, "C:\out" with entry "..\x.txt" resolves to "C:\x.txt". That does not start
        ' with "C:\out\", so it is rejected.
        If Not target.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase) Then
            Throw New System.IO.IOException("entry '" & entryFullName & "' lies outside the destination directory")
        End If
        Return target
    End Function

    Private Shared ReadOnly Property LoggingPath As String
        Get
            Return PublicSettingsProperty.Settings.LoggingPath
        End Get
    End Property
    ''' <summary>
    ''' Errors while logging are swallowed, so a logging failure never replaces the result of the
    ''' zip operation.
    ''' </summary>
    Private Shared Sub WriteToLogFile(ByVal description As String, ByVal source As String)
        Try
            ' The timestamp is in UTC and uses the invariant culture, so log lines look the same
            ' on every machine.
            WriteTextToFile(Path.Combine(LoggingPath, "zip.log"), Date.UtcNow.ToString("dd.MM.yyyy HH:mm:ss.fff", Globalization.CultureInfo.InvariantCulture) & " - " & description & " [" & source & "]" & vbNewLine)
        Catch excep As Exception
            'nop
        End Try
    End Sub
    Private Shared Sub WriteTextToFile(path As String, content As String)
        File.WriteTextToFile(path, content)
    End Sub
End Class
End Namespace
