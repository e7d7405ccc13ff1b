' Recovers a picture stored as Base64 text in a user cell of a Visio shape and writes it as a file
' under the user's temp folder, in visTABLEtouch\LayoutImages\<hash>, returning the full file
' path, or "" on any failure. Deserialize reads the cell named by UserCellNamePictureFileData and
' names the subfolder after GetInt64HashCode of the data. Identical data with the same file name
' always maps to the same path. An existing non-empty file there is reused without rewriting, so
' repeated calls act as a cache.
Imports Microsoft.Office.Interop.Visio
Imports Valvato.Vistable.Touch.UserCell
Imports Valvato.Vistable.TypeLibrary.UserCellNames
Public Class ReadPictureFromShapeService
    Public Shared Function Deserialize(shp As Shape, pictureFileName As String) As String
        Dim data As String
        data = Valvato.Vistable.Touch.UserCell.UserCell.LeseNutzerZelle(shp, UserCellNamePictureFileData, True, "", False)
        Dim Daten() As Byte
        Dim hashFolder As String
        Dim filePath As String
        Dim dateiname As String

        Try
            ' The marker text is turned back into double quotes before decoding; if the cell gave
            ' Nothing, Replace throws and the method returns "".
            data = data.Replace("VISTABLEESCAPECHAR", """")
        Catch ex As Exception
            Return ""
        End Try

        Try
            ' Text that is not valid Base64 ends the method with "".
            Daten = Convert.FromBase64String(data)
        Catch ex As Exception
            Return ""
        End Try

        ' The hash is taken from the text after the marker replacement, and the Long becomes the
        ' folder name in decimal, so it may start with "-"; empty data gives 0.
        hashFolder = GetInt64HashCode(data)


        ' A blank or whitespace-only file name skips all writing and falls through to the final
        ' "".
        If pictureFileName.Trim.Length > 0 Then

            If Not System.IO.Directory.Exists(System.IO.Path.Combine(System.IO.Path.GetTempPath, "visTABLEtouch", "LayoutImages", hashFolder)) Then
                Try
                    System.IO.Directory.CreateDirectory(System.IO.Path.Combine(System.IO.Path.GetTempPath, "visTABLEtouch", "LayoutImages", hashFolder))
                Catch ex As Exception
                    Return ""
                End Try
            End If

            dateiname = pictureFileName
            Dim baseFolder As String = System.IO.Path.Combine(System.IO.Path.GetTempPath, "visTABLEtouch", "LayoutImages", hashFolder)
            Try
                ' The base is normalised to end in exactly one separator, so the prefix test below
                ' cannot accept a sibling folder whose name merely starts with the hash, such as
                ' "123abc" next to "123".
                Dim baseFull As String = System.IO.Path.GetFullPath(baseFolder).TrimEnd(System.IO.Path.DirectorySeparatorChar, System.IO.Path.AltDirectorySeparatorChar) & System.IO.Path.DirectorySeparatorChar
                filePath = System.IO.Path.GetFullPath(System.IO.Path.Combine(baseFolder, dateiname))
                ' Names containing ".." or a rooted path resolve outside the hash folder and are
                ' rejected here.
                If Not filePath.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase) Then
                    Return ""
                End If
            Catch ex As Exception
                Return ""
            End Try
            If System.IO.File.Exists(filePath) AndAlso New System.IO.FileInfo(filePath).Length > 0 Then
                Return filePath
            End If

            Try
                ' FileMode.Create overwrites a zero-length file left at this path.
                Using stream As New System.IO.FileStream(filePath, System.IO.FileMode.Create)
                    Using writer As New System.IO.BinaryWriter(stream)
                        writer.Write(Daten)
                    End Using
                End Using
            Catch ex As Exception
                Return ""
            End Try

            ' If the decoded data was empty, the file has length 0 and the method returns "".
            If System.IO.File.Exists(filePath) AndAlso New System.IO.FileInfo(filePath).Length > 0 Then
                Return filePath
            End If

        End If

        Return ""

    End Function

    Public Shared ReadOnly Property UserCellNamePictureFileData As String
        Get
            Return UserCellName(UserCells.BildDateiDaten)
        End Get
    End Property

    ''' <summary>
    ''' Hashes the UTF-16 bytes with SHA-256 and XORs the 64-bit words at byte offsets 0, 8 and 24,
    ''' skipping offset 16; BitConverter reads them in the platform's byte order. Null or empty text
    ''' gives 0.
    ''' </summary>
    Private Shared Function GetInt64HashCode(ByVal strText As String) As Long
        Dim hashCode As Int64 = 0
        If Not (String.IsNullOrEmpty(strText)) Then
            Dim byteContents As Byte() = System.Text.Encoding.Unicode.GetBytes(strText)
            Dim hash As System.Security.Cryptography.SHA256CryptoServiceProvider = New System.Security.Cryptography.SHA256CryptoServiceProvider()
            Dim hashText As Byte() = hash.ComputeHash(byteContents)
            Dim hashCodeStart As Int64 = BitConverter.ToInt64(hashText, 0)
            Dim hashCodeMedium As Int64 = BitConverter.ToInt64(hashText, 8)
            Dim hashCodeEnd As Int64 = BitConverter.ToInt64(hashText, 24)
            hashCode = hashCodeStart Xor hashCodeMedium Xor hashCodeEnd
        End If

        Return hashCode
    End Function
End Class
