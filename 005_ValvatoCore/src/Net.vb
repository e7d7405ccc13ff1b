' Sends HTTP requests through the Windows system proxy and asks the user for proxy credentials
' with the Windows credential dialog when a 401 or 407 comes back. Each request routine builds an
' HttpWebRequest that uses the system proxy with default credentials, then loops for at most three
' attempts. A 200 ends the loop. A prompt-triggering status shows the CredUI dialog and rebuilds
' the request with the entered credentials. A success confirms the target to CredUI. MyWebRequest
' and CheckUpdateServerStatus go through the private GET routine. The POST routine runs the same
' GET loop before posting, and GetProxy returns the proxy object from the request that finally
' succeeded.
Imports System.Net.Sockets
Imports System.Text
Imports System.Net
Imports System.IO
Imports System.Runtime.InteropServices
Imports Valvato

''' <summary>
''' Every member is Shared and no field exists, so no state survives between calls; each call builds
''' its own request and proxy object.
''' </summary>
Public NotInheritable Class Net

    ''' <summary>
    ''' Prüft, ob eine Internetverbindung verfügbar ist. Bei <c>True</c> ist mit hoher Wahrscheinlichkeit eine Verbindung nach außen möglich und 
    ''' für gewisse Features des Vistable-Clients kann eine Kommunikation ausgeführt werden.
    ''' </summary>
    Public Shared ReadOnly Property InternetConnectionAvailable As Boolean
        Get
            ' Opening a TCP connection to port 80 of a fixed host is the whole test, and any
            ' exception (name resolution, refusal, timeout) maps to False; the connection is made
            ' directly and does not consult the system proxy used by the request routines.
            Try
                Dim client As New TcpClient("www.vendor.example", 80)
                ' Only reachability matters, so the socket is closed at once without sending data.
                client.Close()
                Return True

            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Führt eine Webanfrage aus. Das Ergebnis der Webanfrage wird als String zurück gegeben.
    ''' </summary>
    ''' <param name="strURL">Zieladresse zur Abfrage.</param>
    ''' <param name="userAgent">Der Useragent, der zur Webanfrage genutzt wird.</param>
    Private Shared Function MyWebRequestWithProxySupport(ByVal strURL As String, ByVal userAgent As String) As String
        Dim responseData As String = ""
        Dim hwrequest As HttpWebRequest = DirectCast(HttpWebRequest.Create(strURL), HttpWebRequest)

        ' Get the proxy information for this request from Internet Explorer 
        Dim proxyObject As IWebProxy = WebRequest.GetSystemWebProxy()

        ' DefaultCredentials lets an integrated-authentication proxy accept the logged-on Windows
        ' identity without any prompt; the prompt branch replaces these credentials later.
        proxyObject.Credentials = CredentialCache.DefaultCredentials
        hwrequest.Proxy = proxyObject

        hwrequest.Method = "GET"
        ' The fixed browser-style agent is the default; only a non-empty userAgent overrides it,
        ' so Nothing and "" both keep the default.
        hwrequest.UserAgent = "Mozilla/5.0 (compatible; MSIE 9.0; Windows NT 6.1; WOW64; Trident/5.0)"
        If userAgent IsNot Nothing AndAlso userAgent.Length > 0 Then hwrequest.UserAgent = userAgent
        ' The 4000 ms timeout surfaces as a WebException whose status is not ProtocolError, so it
        ' ends the method by throwing instead of retrying.
        hwrequest.Timeout = 4000
        hwrequest.KeepAlive = True

        Dim hwresponse As HttpWebResponse = Nothing

        Dim proxySplit = hwrequest.Proxy.GetProxy(New Uri(strURL)).Authority.ToString()



        ' Keeps the most recent failure so that hitting the attempt limit rethrows the real cause
        ' rather than the generic message.
        Dim lastException As Exception = Nothing
        ' Up to three attempts, each possibly preceded by a credential prompt. Once they are used
        ' up, the next loop pass throws lastException.
        Dim maxRetries = 3
        Dim attemptCounter = 0
        ' Only a 200 ends the loop; any other status reached without an exception just counts as
        ' another attempt.
        While hwresponse Is Nothing OrElse hwresponse.StatusCode <> HttpStatusCode.OK
            attemptCounter += 1
            ' With maxRetries 3, attempts 1 to 3 run and the fourth pass throws, e.g. after two
            ' prompts followed by a third failing attempt.
            If attemptCounter > maxRetries Then
                ' stop after X tries

                If lastException Is Nothing Then lastException = New Exception("webRequest failed. no details available, maximum number of retries reached")

                Throw lastException
            End If
            Try
                hwresponse = DirectCast(hwrequest.GetResponse(), HttpWebResponse)


                ' Confirms to CredUI that credentials for this target worked; with
                ' EXPECT_CONFIRMATION a prompted entry is only persisted after this call. It also
                ' runs when no prompt happened.
                CredUIConfirmCredentials(proxySplit, True)

            Catch ex As WebException
                ' ProtocolError means an HTTP error status arrived, so ex.Response holds it; every
                ' other status, such as name resolution failure or timeout, is thrown at once.
                If ex.Status = WebExceptionStatus.ProtocolError Then

                    ' Storing the error response keeps the loop condition true, since its status
                    ' is not 200.
                    hwresponse = DirectCast(ex.Response, HttpWebResponse)
                    Select Case hwresponse.StatusCode
                        ' Both the server's 401 and the proxy's 407 open the dialog, and both use
                        ' the proxy authority as target name.
                        Case HttpStatusCode.Unauthorized, HttpStatusCode.ProxyAuthenticationRequired

                            Dim credui As New CREDUI_INFO()
                            credui.pszCaptionText = "Proxy: " & proxySplit
                            ' Status text plus the Proxy-Authenticate header, when present, tells
                            ' the user which scheme or realm is requested.
                            credui.pszMessageText = hwresponse.StatusDescription.ToString() & vbCr & vbLf

                            If hwresponse.Headers(HttpResponseHeader.ProxyAuthenticate) IsNot Nothing Then
                                credui.pszMessageText &= hwresponse.Headers(HttpResponseHeader.ProxyAuthenticate).ToString()
                            End If

                            ' cbSize must equal the marshalled size of the structure for CredUI to
                            ' accept it.
                            credui.cbSize = Marshal.SizeOf(credui)

                            ' Both buffers hold 100 characters and the same 100 is passed as
                            ' maximum length below, so the two values must change together.
                            Dim username As New StringBuilder(100)
                            Dim password As New StringBuilder(100)
                            Dim save As Boolean = False
                            ' PERSIST with EXPECT_CONFIRMATION saves the entry only once
                            ' CredUIConfirmCredentials confirms it; GENERIC_CREDENTIALS treats the
                            ' target as a plain name rather than a Windows logon.
                            Dim flags = CREDUI_FLAGS.PERSIST Or CREDUI_FLAGS.EXPECT_CONFIRMATION Or CREDUI_FLAGS.GENERIC_CREDENTIALS

                            ' Any result other than NO_ERROR, including ERROR_CANCELLED when the
                            ' user presses Cancel, throws with the WebException as inner
                            ' exception.
                            If CredUIPromptForCredentials(credui,
                                                       proxySplit,
                                                       IntPtr.Zero,
                                                       0,
                                                       username,
                                                       100,
                                                       password,
                                                       100,
                                                       save,
                                                       flags) <> CredUIReturnCodes.NO_ERROR Then Throw New Exception(hwresponse.StatusCode.ToString() & ": ", ex)

                            ' A request that already produced a response can't be sent again, so
                            ' it is aborted, ignoring any error, and a fresh one is built.
                            Try
                                hwrequest.Abort()
                            Catch ex2 As Exception
                            End Try

                            ' and start again
                            hwrequest = DirectCast(HttpWebRequest.Create(strURL), HttpWebRequest)
                            ' The fresh request takes userAgent exactly as passed, without the
                            ' default fallback applied to the first request.
                            hwrequest.UserAgent = userAgent
                            ' PreAuthenticate sends the credentials with later requests to this
                            ' URI without waiting for another challenge.
                            hwrequest.PreAuthenticate = True
                            hwrequest.Proxy = proxyObject
                            hwrequest.Method = "GET"
                            hwrequest.Timeout = 4000
                            ' The credentials are set on the shared proxyObject, replacing
                            ' DefaultCredentials for the remaining attempts; the next loop pass
                            ' sends this new request.
                            hwrequest.Proxy.Credentials = New NetworkCredential(username.ToString(), password.ToString())
                    End Select

                    ' Set for every protocol error, including statuses other than 401 and 407 that
                    ' retry without a prompt, so the attempt limit rethrows the last HTTP status.
                    lastException = New Exception(hwresponse.StatusCode.ToString() & ": ", ex)
                Else
                    ' probably DNS or HostNotFound
                    lastException = New Exception(ex.Status.ToString(), ex)
                    Throw lastException
                End If
            Catch generalException As Exception
                ' Any other exception from GetResponse or the confirmation call is wrapped and
                ' thrown, ending the loop.
                lastException = New Exception("failed: ", generalException)
                Throw lastException
            End Try
        End While

        ' Reached only with a 200 response; the body is decoded by StreamReader's default (UTF-8
        ' unless a byte order mark says otherwise), not by the response charset.
        Dim sr As New StreamReader(hwresponse.GetResponseStream())
        responseData = sr.ReadToEnd()
        sr.Close()

        Return responseData

    End Function

    ''' <summary>
    ''' Runs the same authenticated GET loop, then closes that response and sends the form body as a
    ''' POST to the same URL through the proxy that succeeded. Failures in the GET phase return
    ''' Nothing instead of throwing: a cancelled prompt, a non-protocol WebException or the attempt
    ''' limit. Errors in the POST phase itself propagate to the caller.
    ''' </summary>
    Public Shared Function MyWebRequest3POST(strURL As String, postData As String, Optional userAgent As String = "") As String
        Dim hwrequest As HttpWebRequest = DirectCast(HttpWebRequest.Create(strURL), HttpWebRequest)

        ' Get the proxy information for this request from Internet Explorer 
        Dim proxyObject As IWebProxy = WebRequest.GetSystemWebProxy()

        proxyObject.Credentials = CredentialCache.DefaultCredentials
        hwrequest.Proxy = proxyObject

        ' The first request is a GET whose body is discarded; it only settles proxy authentication
        ' and collects cookies.
        hwrequest.Method = "GET"
        hwrequest.UserAgent = "Mozilla/5.0 (compatible; MSIE 9.0; Windows NT 6.1; WOW64; Trident/5.0)"
        If userAgent IsNot Nothing AndAlso userAgent.Length > 0 Then hwrequest.UserAgent = userAgent
        hwrequest.Timeout = 4000
        hwrequest.KeepAlive = True

        Dim hwresponse As HttpWebResponse = Nothing

        Dim proxySplit = hwrequest.Proxy.GetProxy(New Uri(strURL)).Authority.ToString()
        Dim maxRetries = 3
        Dim attemptCounter = 0
        While hwresponse Is Nothing OrElse hwresponse.StatusCode <> HttpStatusCode.OK
            attemptCounter += 1
            If attemptCounter > maxRetries Then
                ' stop after X tries
                Return Nothing
            End If
            ' Here a 401 matches an empty Case and only a 407 prompts, and any non-WebException is
            ' swallowed, so both cases simply use up an attempt and retry.
            Try
                hwresponse = DirectCast(hwrequest.GetResponse(), HttpWebResponse)

                ' confirm for the current proxy,
                ' that the current name/password is ok
                ' so it gets added to the credential cache used by Internet Explorer
                CredUIConfirmCredentials(proxySplit, True)

            Catch ex As WebException
                If ex.Status = WebExceptionStatus.ProtocolError Then

                    hwresponse = DirectCast(ex.Response, HttpWebResponse)
                    Select Case hwresponse.StatusCode
                        Case HttpStatusCode.Unauthorized
                        Case HttpStatusCode.ProxyAuthenticationRequired

                            Dim credui As New CREDUI_INFO()
                            credui.pszCaptionText = "Proxy: " & proxySplit
                            credui.pszMessageText = hwresponse.StatusDescription.ToString() & vbCr & vbLf

                            If hwresponse.Headers(HttpResponseHeader.ProxyAuthenticate) IsNot Nothing Then
                                credui.pszMessageText &= hwresponse.Headers(HttpResponseHeader.ProxyAuthenticate).ToString()
                            End If

                            credui.cbSize = Marshal.SizeOf(credui)

                            Dim username As New StringBuilder(100)
                            Dim password As New StringBuilder(100)
                            Dim save As Boolean = False
                            Dim flags = CREDUI_FLAGS.PERSIST Or CREDUI_FLAGS.EXPECT_CONFIRMATION Or CREDUI_FLAGS.GENERIC_CREDENTIALS
                            ' A cancelled or failed prompt returns Nothing rather than throwing.
                            If CredUIPromptForCredentials(credui,
                                                       proxySplit,
                                                       IntPtr.Zero,
                                                       0,
                                                       username,
                                                       100,
                                                       password,
                                                       100,
                                                       save,
                                                       flags) <> CredUIReturnCodes.NO_ERROR Then Return Nothing

                            ' and start again
                            hwrequest = DirectCast(HttpWebRequest.Create(strURL), HttpWebRequest)
                            hwrequest.UserAgent = userAgent
                            ' Neither Method nor Proxy is set on this request, so it uses the
                            ' framework defaults, GET and WebRequest.DefaultWebProxy, and the next
                            ' line puts the entered credentials on that default proxy.
                            hwrequest.PreAuthenticate = True

                            hwrequest.Timeout = 4000
                            hwrequest.Proxy.Credentials = New NetworkCredential(username.ToString(), password.ToString())
                    End Select
                Else
                    ' probably DNS or HostNotFound
                    Return Nothing
                End If
            Catch generalException As Exception
            End Try
        End While

        ' The cookies from the authenticated GET and the proxy object that carried the accepted
        ' credentials are kept so that the POST request can reuse them.
        Dim cook = hwresponse.Cookies
        hwresponse.Close()
        Dim usedProxy = hwrequest.Proxy

        hwrequest = DirectCast(WebRequest.Create(strURL), HttpWebRequest)
        hwrequest.Proxy = usedProxy
        For i As Integer = 1 To cook.Count()
            hwrequest.CookieContainer.Add(cook(i))
        Next

        Dim method As String = "POST"
        hwrequest.Method = method
        ' The caller's text becomes the value of one form field named additional, e.g. "abc" is
        ' sent as "additional=abc"; it is not URL-encoded, so callers must encode characters such
        ' as & and = themselves.
        postData = "additional=" & postData

        ' Convert the string into a byte array.
        Dim byteArray As Byte() = Encoding.UTF8.GetBytes(postData)
        ' ContentLength is set from the UTF-8 byte count rather than the character count, so
        ' non-ASCII text still matches the header.
        hwrequest.ContentType = "application/x-www-form-urlencoded"

        ' Set the ContentLength property of the WebRequest.
        hwrequest.ContentLength = byteArray.Length

        ' Get the request stream.
        Dim dataStream As Stream = hwrequest.GetRequestStream()

        ' Write the data to the request stream.
        dataStream.Write(byteArray, 0, byteArray.Length)

        ' Close the Stream object.
        dataStream.Close()
        ' Get the response.
        Dim postresponse As WebResponse = hwrequest.GetResponse()
        ' Display the status.
        Console.WriteLine(DirectCast(postresponse, HttpWebResponse).StatusDescription)

        ' Get the stream containing content returned by the server.
        dataStream = postresponse.GetResponseStream()
        ' Open the stream using a StreamReader for easy access.
        Dim reader As New StreamReader(dataStream)

        ' Read the content.
        Dim responseFromServer As String = reader.ReadToEnd()
        ' Display the content.
        Console.WriteLine(responseFromServer)
        ' Clean up the streams.
        reader.Close()
        dataStream.Close()
        postresponse.Close()

        ' The POST body is returned whatever its success status, which is only written to the
        ' console; an HTTP error status makes GetResponse throw out of this method.
        Return responseFromServer

    End Function

    ''' <summary>
    ''' True only when the test endpoint answers exactly "OK" (case-sensitive, no surrounding
    ''' whitespace); any exception, including a cancelled prompt or the attempt limit, yields False.
    ''' </summary>
    Public Shared Function CheckUpdateServerStatus(ByVal userAgent As String) As Boolean
        Dim strData = ""
        Try

            strData = MyWebRequest("http://www.vendor.example/licserver/test.php", userAgent)

        Catch ex As Exception
            strData = Nothing
        End Try

        If strData IsNot Nothing AndAlso strData = "OK" Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Public entry to the private GET routine; Throw ex resets the stack trace to this method,
    ''' while the wrapped inner exceptions keep their own traces.
    ''' </summary>
    Public Shared Function MyWebRequest(uri As String, userAgent As String) As String
        Try
            Return MyWebRequestWithProxySupport(uri, userAgent)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the authentication loop against url only to obtain a working proxy. It returns the
    ''' request's proxy after a 200. It returns Nothing on a cancelled prompt, a non-protocol error,
    ''' any other exception, or after three attempts. The returned object carries the credentials
    ''' that were accepted, so callers can reuse it without another prompt.
    ''' </summary>
    Public Shared Function GetProxy(url As String, useragent As String) As IWebProxy
        Dim hwresponse As HttpWebResponse = Nothing

        Dim hwrequest As HttpWebRequest = DirectCast(HttpWebRequest.Create(url), HttpWebRequest)

        Dim proxyObject As IWebProxy = WebRequest.GetSystemWebProxy()
        proxyObject.Credentials = CredentialCache.DefaultCredentials
        hwrequest.Proxy = proxyObject

        ' The target is taken from proxyObject directly, which is the same object as
        ' hwrequest.Proxy at this point.
        Dim proxySplit = proxyObject.GetProxy(New Uri(url)).Authority.ToString()

        ' Up to three attempts. Each 407 prompts again until a 200, an error, a cancelled prompt
        ' or the attempt limit ends the loop.
        Dim maxRetries = 3
        Dim attemptCounter = 0
        While hwresponse Is Nothing OrElse hwresponse.StatusCode <> HttpStatusCode.OK
            attemptCounter += 1
            If attemptCounter > maxRetries Then Return Nothing

            Try
                hwresponse = DirectCast(hwrequest.GetResponse(), HttpWebResponse)
                CredUIConfirmCredentials(proxySplit, True)

            Catch ex As WebException
                If ex.Status = WebExceptionStatus.ProtocolError Then

                    hwresponse = DirectCast(ex.Response, HttpWebResponse)
                    Select Case hwresponse.StatusCode
                        Case HttpStatusCode.Unauthorized
                        Case HttpStatusCode.ProxyAuthenticationRequired

                            Dim credui = New CREDUI_INFO()
                            credui.pszCaptionText = "Proxy: " & proxySplit
                            credui.pszMessageText = hwresponse.StatusDescription.ToString() & vbCr & vbLf

                            If hwresponse.Headers(HttpResponseHeader.ProxyAuthenticate) IsNot Nothing Then
                                credui.pszMessageText &= hwresponse.Headers(HttpResponseHeader.ProxyAuthenticate).ToString()
                            End If

                            credui.cbSize = Marshal.SizeOf(credui)

                            Dim username As New StringBuilder(100)
                            Dim password As New StringBuilder(100)
                            Dim save As Boolean = False
                            Dim flags = CREDUI_FLAGS.PERSIST Or CREDUI_FLAGS.EXPECT_CONFIRMATION Or CREDUI_FLAGS.GENERIC_CREDENTIALS

                            If CredUIPromptForCredentials(credui,
                                                       proxySplit,
                                                       IntPtr.Zero,
                                                       0,
                                                       username,
                                                       100,
                                                       password,
                                                       100,
                                                       save,
                                                       flags) <> CredUIReturnCodes.NO_ERROR Then Return Nothing

                            ' The replacement request is not given proxyObject, so after a prompt
                            ' its Proxy, and thus the value returned at the end, is the framework
                            ' default proxy holding the entered credentials.
                            hwrequest = DirectCast(HttpWebRequest.Create(url), HttpWebRequest)
                            hwrequest.UserAgent = useragent
                            hwrequest.PreAuthenticate = True
                            hwrequest.Timeout = 4000
                            hwrequest.Proxy.Credentials = New NetworkCredential(username.ToString(), password.ToString())
                            hwrequest.PreAuthenticate = True

                    End Select

                Else
                    Return Nothing
                End If
            Catch generalException As Exception
                Return Nothing
            End Try

        End While


        ' Only the response is closed; the returned proxy stays usable for later requests.
        hwresponse.Close()
        Return hwrequest.Proxy
    End Function

#Region "Proxy credential handling via CredUI"

    ''' <summary>
    ''' Values are the Win32 error codes CredUI can return; this class compares only against
    ''' NO_ERROR and treats every other value as failure.
    ''' </summary>
    Public Enum CredUIReturnCodes As Integer
        NO_ERROR = 0
        ERROR_CANCELLED = 1223
        ERROR_NO_SUCH_LOGON_SESSION = 1312
        ERROR_NOT_FOUND = 1168
        ERROR_INVALID_ACCOUNT_NAME = 1315
        ERROR_INSUFFICIENT_BUFFER = 122
        ERROR_INVALID_PARAMETER = 87
        ERROR_INVALID_FLAGS = 1004
    End Enum

    ''' <summary>
    ''' Sequential layout and field order mirror the native CREDUI_INFO; hwndParent and hbmBanner
    ''' stay zero, so the dialog has no owner window and uses the default banner.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Private Structure CREDUI_INFO
        Public cbSize As Integer
        Public hwndParent As IntPtr
        Public pszMessageText As String
        Public pszCaptionText As String
        Public hbmBanner As IntPtr
    End Structure

    ''' <summary>
    ''' Bit values equal the native CREDUI_FLAGS constants so combinations pass straight through;
    ''' only PERSIST, EXPECT_CONFIRMATION and GENERIC_CREDENTIALS are used here.
    ''' </summary>
    <Flags()>
    Private Enum CREDUI_FLAGS
        INCORRECT_PASSWORD = &H1
        DO_NOT_PERSIST = &H2
        REQUEST_ADMINISTRATOR = &H4
        EXCLUDE_CERTIFICATES = &H8
        REQUIRE_CERTIFICATE = &H10
        SHOW_SAVE_CHECK_BOX = &H40
        ALWAYS_SHOW_UI = &H80
        REQUIRE_SMARTCARD = &H100
        PASSWORD_ONLY_OK = &H200
        VALIDATE_USERNAME = &H400
        COMPLETE_USERNAME = &H800
        PERSIST = &H1000
        SERVER_CREDENTIAL = &H4000
        EXPECT_CONFIRMATION = &H20000
        GENERIC_CREDENTIALS = &H40000
        USERNAME_TARGET_CREDENTIALS = &H80000
        KEEP_USERNAME = &H100000
    End Enum

    ''' <summary>
    ''' The same proxy authority string goes to this call and to the prompt, so the confirmation
    ''' refers to the target that was prompted for.
    ''' </summary>
    <DllImport("credui.dll", EntryPoint:="CredUIConfirmCredentialsW", CharSet:=CharSet.Unicode)>
    Private Shared Function CredUIConfirmCredentials(targetName As String, <MarshalAs(UnmanagedType.Bool)> confirm As Boolean) As CredUIReturnCodes
    End Function

    ''' <summary>
    ''' With no EntryPoint, CharSet.Ansi makes the marshaller bind the ANSI export; the user's name
    ''' and password come back in the StringBuilders, and pfSave is ByRef to receive the dialog's
    ''' save choice.
    ''' </summary>
    <DllImport("credui.dll", CharSet:=CharSet.Ansi)>
    Private Shared Function CredUIPromptForCredentials(ByRef creditUR As CREDUI_INFO, targetName As String, reserved1 As IntPtr, iError As Integer, userName As StringBuilder, maxUserName As Integer, _
        password As StringBuilder, maxPassword As Integer,
         <MarshalAs(UnmanagedType.Bool)> ByRef pfSave As Boolean, flags As CREDUI_FLAGS) As CredUIReturnCodes
    End Function
#End Region

End Class
