Namespace IO
    ''' <summary>
    ''' provides file features
    ''' </summary>
    ''' <remarks></remarks>
    Public NotInheritable Class [File]

        Private Sub New()
        End Sub

        ''' <summary>
        ''' calculates a crc32 value of a file
        ''' </summary>
        ''' <param name="path">path to file</param>
        ''' <returns>crc32 hash value as string</returns>
        ''' <remarks></remarks>
        Public Shared Function CalculateCrc32(path As String) As String
            Dim fs As System.IO.FileStream = Nothing
            Try
                fs = New System.IO.FileStream(path, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read, 8192)
                ' &HFFFFFFFF is -1 as an Int32, so the register starts with all bits set.
                Dim CRC32Result As Int32 = &HFFFFFFFF
                Dim Buffer(4096) As Byte
                Dim ReadSize As Int32 = 4096
                ' An empty file reads 0 bytes and skips the loop, yielding Hex(Not -1) = "0".
                Dim Count As Int32 = fs.Read(Buffer, 0, ReadSize)
                Dim CRC32Table(256) As Int32
                ' Reflected polynomial, so the table tests the low bit and shifts right.
                Dim DWPolynomial As Int32 = &HEDB88320
                Dim DWCRC As Int32
                Dim i, j As Int32
                ' Create CRC32 Table
                For i = 0 To 255
                    DWCRC = i
                    For j = 8 To 1 Step -1
                        If (DWCRC And 1) Then
                            ' Emulates an unsigned right shift by one on a signed Int32. Clearing
                            ' bit 0 makes the division exact, and the mask drops the sign bit.
                            ' Example: &HFFFFFFFE \ 2 = -1, and masking gives &H7FFFFFFF.
                            DWCRC = ((DWCRC And &HFFFFFFFE) \ 2) And &H7FFFFFFF
                            DWCRC = DWCRC Xor DWPolynomial
                        Else
                            DWCRC = ((DWCRC And &HFFFFFFFE) \ 2) And &H7FFFFFFF
                        End If
                    Next j
                    CRC32Table(i) = DWCRC
                Next i
                ' Calculate CRC32
                Do While (Count > 0)
                    For i = 0 To (Count - 1)
                        ' The same trick shifts right by eight. The table index is the low
                        ' register byte XOR the next data byte.
                        CRC32Result = (((CRC32Result And &HFFFFFF00) \ &H100) And &HFFFFFF) Xor CRC32Table((CRC32Result And &HFF) Xor Buffer(i))
                    Next i
                    Count = fs.Read(Buffer, 0, ReadSize)
                Loop
                fs.Close()
                ' Final inversion. Hex drops leading zeros, so a result can be shorter than eight
                ' digits, e.g. "ABC" rather than "00000ABC".
                Return Hex(Not (CRC32Result))

            Catch ex As Exception
                ' An empty string stands for any failure to open or read the file.
                If fs IsNot Nothing Then fs.Close()
                Return ""
            End Try

        End Function

        ''' <summary>
        ''' gets the content type of file from registry of system
        ''' </summary>
        ''' <param name="path">path to the file</param>
        ''' <returns>content type string</returns>
        ''' <remarks></remarks>
        Public Shared Function GetContentType(path As String) As String
            Const contentType As String = "application/octet-stream"
            Dim ext As String = System.IO.Path.GetExtension(path).ToLower()
            Dim registryKey As Microsoft.Win32.RegistryKey

            Try
                registryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(ext)
            Catch
                registryKey = Nothing
            End Try

            If registryKey IsNot Nothing Then
                Try
                    ' GetValue returns Nothing when the value is missing. The resulting exception
                    ' falls back to the default type.
                    Return registryKey.GetValue("Content Type").ToString()
                Catch
                    Return contentType
                Finally
                    registryKey.Close()
                End Try
            End If

            Return contentType
        End Function

        ''' <summary>
        ''' provides a string with path separator
        ''' </summary>
        ''' <param name="value">given string</param>
        ''' <returns>string with separator char</returns>
        ''' <remarks></remarks>
        Public Shared Function StringWithPathSeparator(value As String) As String
            ' value must not be Nothing. Empty or whitespace-only input is returned unchanged.
            If value.Trim.Length > 0 Then
                If Right(value, 1) <> System.IO.Path.DirectorySeparatorChar Then
                    Return value & System.IO.Path.DirectorySeparatorChar
                End If
            End If

            Return value
        End Function

        ''' <summary>
        '''  Returns the contents of a text file as String
        ''' </summary>
        ''' <param name="path">path to the file</param>
        ''' <returns>Returns the contents (decoded as UTF8) of the file as String</returns>
        ''' <remarks></remarks>
        Public Shared Function FileContent(path As String) As String
            ' A missing, unopenable or unreadable file returns "", the same as an empty file.
            If System.IO.File.Exists(path) Then
                ' Open the file to read from.
                Dim sr As System.IO.StreamReader
                Try
                    ' This overload also honours a byte order mark, so a file with a UTF-16 BOM is
                    ' still decoded correctly.
                    sr = New System.IO.StreamReader(path, System.Text.Encoding.UTF8)
                Catch ex As Exception
                    Return ""
                End Try

                If Not sr Is Nothing Then
                    Try
                        Dim str As String = sr.ReadToEnd()
                        sr.Close()
                        Return str
                    Catch
                        sr.Close()
                        Return ""
                    End Try
                End If
            End If

            Return ""
        End Function

        ''' <summary>
        ''' detects if files are different by comparing md5 hashes
        ''' </summary>
        ''' <param name="path1">path to the 1st file</param>
        ''' <param name="path2">path to the 2nd file</param>
        ''' <returns>True if files are different, False if not</returns>
        ''' <remarks></remarks>
        Public Shared Function FilesAreDifferent(path1 As String, path2 As String) As Boolean
            ' A missing file on either side counts as different, even when both are missing.
            If Not System.IO.File.Exists(path1) Then
                Return True
            End If

            If Not System.IO.File.Exists(path2) Then
                Return True
            End If

            Dim file1 As New System.IO.FileInfo(path1)
            Dim lengthFile1 As Long = file1.Length
            Dim lengthFile2 As Long = 0
            Dim file2 As New System.IO.FileInfo(path2)
            lengthFile2 = file2.Length

            ' Length is compared first, so files of unequal size are never hashed.
            If lengthFile1 <> lengthFile2 Then
                Return True
            End If

            Return (Crypt.Md5FileHash(path1) <> Crypt.Md5FileHash(path2))
        End Function

        ''' <summary>
        ''' detect if file is on unc path or is mapped on network
        ''' doesn't use any filesystem access
        ''' </summary>
        ''' <param name="path"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function FileIsOnNetwork(path As String) As Boolean
            If path.Length > 1 Then
                ' A leading "\\" is taken as a UNC path without querying any drive.
                If path.Substring(0, 2) = "\\" Then Return True
            Else
                If path.Length = 0 Then Return False
            End If

            Dim dInfo As System.IO.DriveInfo = Nothing
            Try
                ' A relative path has no root, so DriveInfo throws and the result is False.
                dInfo = New System.IO.DriveInfo(System.IO.Path.GetPathRoot(path))
            Catch
            End Try

            If dInfo IsNot Nothing Then
                Return (dInfo.DriveType = System.IO.DriveType.Network)
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Write text to given file
        ''' </summary>
        ''' <param name="path">path to text file</param>
        ''' <param name="content">content</param>
        Public Shared Sub WriteTextToFile(path As String, content As String)
            Dim fileInfo As System.IO.FileInfo

            Try
                fileInfo = New System.IO.FileInfo(path)
            Catch
                Exit Sub
            End Try

            Dim writer As System.IO.TextWriter
            Try
                ' AppendText creates a missing file and appends UTF-8 text. A missing directory
                ' ends here with only a console message.
                writer = fileInfo.AppendText
            Catch ex As Exception
                Console.WriteLine("error on WriteTextToFile: " & ex.Message.ToString())
                Exit Sub
            End Try

            Try
                ' Write and close failures are swallowed, so the caller never learns whether the
                ' text arrived.
                writer.Write(content)
            Catch
            End Try
            Try
                writer.Close()
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Writes a file with given content
        ''' </summary>
        ''' <param name="path">path of file to write</param>
        ''' <param name="content">content of file</param>
        ''' <param name="encoding">encoding type, use System.Text.Encoding.UTF8 or System.Text.Encoding.Unicode according to needs</param>
        ''' <returns>Returns true if write o.k.</returns>
        Public Shared Function WriteTextFile(path As String, content As String, Optional encoding As System.Text.Encoding = Nothing) As Boolean
            Dim pWriter As System.IO.StreamWriter
            Try
                If encoding Is Nothing Then
                    Try
                        ' Without an encoding, StreamWriter writes UTF-8 without a byte order
                        ' mark. Both branches overwrite an existing file.
                        pWriter = New System.IO.StreamWriter(path)
                    Catch
                        Return False
                    End Try
                Else
                    Try
                        pWriter = New System.IO.StreamWriter(path, False, encoding)
                    Catch
                        Return False
                    End Try
                End If

            Catch
                Return False
            End Try

            Try
                ' False after a failed write or close means the file may be partly written.
                pWriter.Write(content)
            Catch
                Try
                    pWriter.Close()
                Catch
                End Try
                Return False
            End Try
            Try
                pWriter.Close()
            Catch
                Return False
            End Try

            Return True
        End Function

        ''' <summary>
        ''' Returns the contents of a text file as String
        ''' </summary>
        ''' <param name="path">path to the file</param>
        ''' <param name="encoding">encoding type, use System.Text.Encoding.UTF8 or System.Text.Encoding.Unicode according to needs</param>
        ''' <returns>Returns the contents of the file as String</returns>
        ''' <remarks></remarks>
        Public Shared Function ReadTextFile(path As String, Optional encoding As System.Text.Encoding = Nothing) As String
            Dim sr As System.IO.StreamReader

            If encoding Is Nothing Then
                Try
                    ' FileShare.ReadWrite allows reading a file that another process still has
                    ' open for writing, such as the debug log.
                    sr = New System.IO.StreamReader(New System.IO.FileStream(path, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite))
                Catch
                    Return ""
                End Try
            Else
                Try
                    sr = New System.IO.StreamReader(New System.IO.FileStream(path, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite), encoding)
                Catch
                    Return ""
                End Try
            End If

            Dim content As String

            Try
                ' A read failure returns "" rather than partial text.
                content = sr.ReadToEnd()
            Catch
                content = ""
            End Try
            sr.Close()

            Return content
        End Function

        ''' <summary>
        ''' file extension is kept in any case
        ''' generates a new filename for a file if first file is already in use
        ''' </summary>
        ''' <param name="path">path to the file, path must point to a file, it doesn't check if path exists for the file itself</param>
        ''' <param name="stringToAppend"></param>
        ''' <returns>returns only the filename of the suggested path</returns>
        ''' <remarks></remarks>
        Public Shared Function NextFileOnlyNameNotUsed(path As String, Optional stringToAppend As String = "_1") As String
            ' If the path already exists, ...
            ' Split the path into two parts, a name and a extension
            ' To build the next path for c:\test.txt,
            ' instead of c:\test_1.txt the name becomes test_1 with the extension .txt
            Dim name As String
            Dim extension As String
            Try
                name = System.IO.Path.GetFileNameWithoutExtension(path)
                extension = System.IO.Path.GetExtension(path)
            Catch
                ' On an invalid path the input is returned whole, not just a file name.
                Return path
            End Try

            ' We'll use a while approach
            While System.IO.File.Exists(path)
                ' The suffix accumulates. With test.txt and test_1.txt present, the result is
                ' test_1_1.txt, not test_2.txt.
                name += stringToAppend
                path = System.IO.Path.GetDirectoryName(path) & "\" & name & extension
            End While

            Return name & extension
        End Function

        ''' <summary>
        ''' returns a hash string of a file with important attributes - this hash is not calculated from heavy data (md5 from file), just from attributes like date, time and medium file atttributes
        ''' </summary>
        ''' <param name="path">path of file</param>
        ''' <returns>comma separated attributes string</returns>
        ''' <remarks></remarks>
        Public Shared Function FileHashFromAttributes(path As String) As String
            If System.IO.File.Exists(path) Then
                Dim fInfo As New System.IO.FileInfo(path)
                ' A fixed de-DE culture keeps the text independent of the machine culture, as
                ' dd.MM.yyyy HH:mm:ss.
                Dim d As System.Globalization.DateTimeFormatInfo = New System.Globalization.CultureInfo("de-DE", False).DateTimeFormat
                ' Local last-write time at one-second resolution. Two writes within one second
                ' that keep the length give the same string, and a time-zone change alters it.
                Dim strModifiedDate As String = System.IO.File.GetLastWriteTime(path).ToString(d.ShortDatePattern + " " + d.LongTimePattern)
                Dim str As String = fInfo.Name & "_" & strModifiedDate & "_" & CStr(fInfo.Length)
                Dim regexSearch As String = New String(System.IO.Path.GetInvalidFileNameChars()) & New String(System.IO.Path.GetInvalidPathChars())
                Dim r As New System.Text.RegularExpressions.Regex(String.Format("[{0}]", System.Text.RegularExpressions.Regex.Escape(regexSearch)))
                ' Characters invalid in file or path names, such as the colons of the time, become
                ' "-", so the result can serve as a file name.
                str = r.Replace(str, "-")

                Return str
            End If

            ' A missing file gives "".
            Return ""
        End Function
    End Class
End Namespace
