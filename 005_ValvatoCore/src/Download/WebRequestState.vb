Imports System.Net
Namespace Download
''' <summary>
''' State of an asynchronous web request: the request, its response and the buffer the response is read into.
''' </summary>
Public MustInherit Class WebRequestState

    Public Property BufferRead As Byte()

    Public MustOverride Property Request As HttpWebRequest

    Public MustOverride Property Response As HttpWebResponse

    Sub New(buffSize As Int32)
        BufferRead = New Byte(buffSize - 1) {}
    End Sub
End Class
End Namespace
