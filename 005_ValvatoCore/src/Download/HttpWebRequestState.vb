' Stores the request and response of one HTTP transfer in private fields behind the overridden
' Request and Response properties, and passes the buffer size to the base constructor.
Imports System.Net
Namespace Download
Public Class HttpWebRequestState
    Inherits WebRequestState

    ''' <summary>
    ''' Both fields start as Nothing, and only the property setters below assign them.
    ''' </summary>
    Private _request As HttpWebRequest
    Private _response As HttpWebResponse

    Public Overrides Property Request As HttpWebRequest
        Get
            Return Me._request
        End Get
        Set(value As HttpWebRequest)
            Me._request = value
        End Set
    End Property

    Public Overrides Property Response As HttpWebResponse
        Get
            Return Me._response
        End Get
        Set(value As HttpWebResponse)
            Me._response = value
        End Set
    End Property

    Sub New(buffSize As Int32)
        MyBase.New(buffSize)
    End Sub
End Class
End Namespace
