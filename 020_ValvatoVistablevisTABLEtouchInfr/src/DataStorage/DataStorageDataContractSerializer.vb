Imports System.IO
Imports System.Runtime.Serialization
Imports System.Xml

Namespace DataStorage

    Friend Class DataStorageDataContractSerializer(Of T)

#Region "Methods"

        ''' <summary>
        ''' The data is written to a temporary file first; any existing file is replaced only
        ''' after writing completes, so a failure while writing leaves the existing file intact.
        ''' </summary>
        Friend Shared Sub Save(data As T, path As String)
            Dim tempPath As String = path & ".tmp"

            Dim serializer As New DataContractSerializer(GetType(T))

            Using writer As XmlWriter = XmlWriter.Create(tempPath, New XmlWriterSettings With {.Indent = True})
                serializer.WriteObject(writer, data)
            End Using

            '' Set File to FileMode.Create
            If File.Exists(path) Then
                File.Delete(path)
            End If
            File.Move(tempPath, path)
        End Sub

        Friend Shared Function Load(path As String) As T
            Dim result As T = Nothing
            Using reader As New StreamReader(path)
                Dim serializer As New DataContractSerializer(GetType(T))
                Dim contentReader As XmlReader = XmlReader.Create(reader)
                ' ReadObject returns Object, converted to T here. A missing file fails earlier,
                ' when the StreamReader opens it.
                result = serializer.ReadObject(contentReader)
                reader.Close()
            End Using
            Return result
        End Function

#End Region
    End Class

End Namespace
