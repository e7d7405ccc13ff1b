' Persists any data-contract type as indented XML through DataContractSerializer, and Load reads
' it back with a serializer for the same type.
Imports System.Runtime.Serialization
Imports System.IO
Imports System.Xml

Namespace Storage

    Public Class DataStorage(Of T)


        ''' <summary>
        ''' The data is written to a temporary file first; the old file is only replaced once
        ''' serialization has completed.
        ''' </summary>
        Public Shared Sub Save(ByVal data As T, ByVal path As String)
            Dim tempPath As String = path & ".tmp"
            Dim serializer As New DataContractSerializer(GetType(T))
            Using writer As XmlWriter = XmlWriter.Create(tempPath, New XmlWriterSettings() With {.Indent = True})
                serializer.WriteObject(writer, data)
            End Using
            ' If WriteObject throws, execution never gets here, so the original file remains and a
            ' partial .tmp file may stay behind; the next Save overwrites it.
            If File.Exists(path) Then
                File.Delete(path)
            End If
            File.Move(tempPath, path)
        End Sub

        Public Shared Function Load(ByVal path As String) As T
            Dim result As T = Nothing
            Using sr As New StreamReader(path)
                Dim serializer As New DataContractSerializer(GetType(T))
                Dim reader As XmlReader = XmlReader.Create(sr)
                ' Unreadable or mismatched XML throws from ReadObject instead of returning
                ' Nothing; the Using closes the stream either way.
                result = CType(serializer.ReadObject(reader), T)
                sr.Close()
            End Using
            Return result
        End Function

    End Class

End Namespace
