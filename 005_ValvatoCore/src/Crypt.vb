Imports System.IO
Imports System.Security.Cryptography

''' <summary>
''' Checksums of files.
''' </summary>
Public NotInheritable Class Crypt

    Private Sub New()
    End Sub

    ''' <summary>MD5 of the file's content as hex text (lower case).</summary>
    Public Shared Function Md5FileHash(path As String) As String
        Using md5 As MD5 = MD5.Create(), stream As FileStream = System.IO.File.OpenRead(path)
            Return BitConverter.ToString(md5.ComputeHash(stream)).Replace("-", "").ToLowerInvariant
        End Using
    End Function

End Class
