Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Web.Script.Serialization

Namespace ExceptionHandling

  ''' <summary>
  ''' Writes error logs and sends bug reports to <see cref="PublicSettingsProperty.BugReportUrl"/>.
  ''' </summary>
  Public NotInheritable Class BugReporter

    Private Shared ReadOnly _reported As New HashSet(Of String)

    Private Sub New()
    End Sub

    ''' <summary>Appends the text with a time stamp to the error log under LoggingPath.</summary>
    ''' <returns>The error log's path.</returns>
    Public Shared Function WriteErrorLog(text As String) As String
      Dim logPath = Path.Combine(Directory.CreateDirectory(PublicSettingsProperty.Settings.LoggingPath).FullName, "error.log")
      System.IO.File.AppendAllText(logPath, Date.UtcNow.ToString("dd.MM.yyyy HH:mm:ss.fff", Globalization.CultureInfo.InvariantCulture) & " - " & text & vbCrLf, Encoding.UTF8)
      Return logPath
    End Function

    ''' <summary>
    ''' Type, message and stack of each exception in the chain (the outer one first, then the inner ones), then info.
    ''' </summary>
    ''' <returns>The text and the importance: the number of inner exceptions that led to the outer one.</returns>
    Public Shared Function DetailsFromException(ex As Exception, info As String) As Tuple(Of String, Integer)
      If ex Is Nothing Then Throw New ArgumentNullException(NameOf(ex))
      Dim sb As New StringBuilder
      Dim inner = 0
      Dim current = ex
      While current IsNot Nothing
        If inner > 0 Then sb.AppendLine("--- inner exception " & inner & " ---")
        sb.AppendLine(current.GetType.FullName & ": " & current.Message)
        If current.StackTrace IsNot Nothing Then sb.AppendLine(current.StackTrace)
        current = current.InnerException
        If current IsNot Nothing Then inner += 1
      End While
      If Not String.IsNullOrEmpty(info) Then sb.AppendLine(info)
      Return Tuple.Create(sb.ToString, inner)
    End Function

    ''' <summary>Short text for the report window: the exception's message and the additional details.</summary>
    Public Shared Function BugDetailsForUser(ex As Exception, infos As Dictionary(Of String, String)) As String
      Dim sb As New StringBuilder(ex.GetType.Name & ": " & ex.Message & vbCrLf)
      If infos IsNot Nothing Then
        For Each kv In infos
          sb.AppendLine(kv.Key & ": " & kv.Value)
        Next
      End If
      Return sb.ToString
    End Function

    ''' <summary>
    ''' Posts the report as JSON to the report address; the same error is sent only once per process.
    ''' Without consent, user name and e-mail address are left out.
    ''' </summary>
    ''' <returns>True when the server accepted the report or it had been sent already.</returns>
    Public Shared Function ReportBugOnceJson(ex As Exception, infos As Dictionary(Of String, String), sendUserName As Boolean, sendEmail As Boolean, comment As String, importance As Integer) As Boolean
      Dim details = DetailsFromException(ex, Nothing).Item1
      SyncLock _reported
        If _reported.Contains(details) Then Return True
      End SyncLock
      Dim shown As New Dictionary(Of String, String)
      If infos IsNot Nothing Then
        For Each kv In infos.Where(Function(i) sendEmail OrElse i.Key <> "Email")
          shown.Add(kv.Key, kv.Value)
        Next
      End If
      Dim entry = If(Assembly.GetEntryAssembly(), Assembly.GetExecutingAssembly()).GetName
      Dim report As New Dictionary(Of String, Object) From {
        {"application", entry.Name}, {"version", entry.Version.ToString}, {"details", details},
        {"infos", shown}, {"comment", comment}, {"importance", importance},
        {"user", If(sendUserName, Environment.UserName, "")}}
      Dim body = Encoding.UTF8.GetBytes(New JavaScriptSerializer().Serialize(report))
      Dim request = DirectCast(WebRequest.Create(PublicSettingsProperty.Settings.BugReportUrl), HttpWebRequest)
      request.Method = "POST"
      request.ContentType = "application/json; charset=utf-8"
      request.ContentLength = body.Length
      Using s = request.GetRequestStream()
        s.Write(body, 0, body.Length)
      End Using
      Using response = DirectCast(request.GetResponse(), HttpWebResponse)
        If CInt(response.StatusCode) \ 100 <> 2 Then Return False
      End Using
      SyncLock _reported
        _reported.Add(details)
      End SyncLock
      Return True
    End Function

    ''' <summary>
    ''' Opens a new e-mail with recipients and attachments in the mail program through Windows' Simple MAPI (mapi32.dll).
    ''' </summary>
    Public Class MAPI

      Private ReadOnly _recipients As New List(Of String)
      Private ReadOnly _attachments As New List(Of String)

      Public Sub AddRecipientTo(email As String)
        _recipients.Add(email)
      End Sub

      Public Sub AddAttachment(path As String)
        _attachments.Add(path)
      End Sub

      ''' <summary>Shows the e-mail in the mail program (MAPI_DIALOG); returns MAPI's return value.</summary>
      Public Function SendMailPopup(subject As String, body As String) As Integer
        Dim allocated As New List(Of IntPtr)
        Dim message As New MapiMessage With {.Subject = subject, .NoteText = body,
          .RecipCount = _recipients.Count, .Recips = ToArray(_recipients.Select(Function(r) New MapiRecipDesc With {.RecipClass = 1, .Name = r, .Address = "SMTP:" & r}).ToList, allocated),
          .FileCount = _attachments.Count, .Files = ToArray(_attachments.Select(Function(f) New MapiFileDesc With {.Position = -1, .PathName = f, .FileName = Path.GetFileName(f)}).ToList, allocated)}
        Try
          Return MAPISendMail(IntPtr.Zero, IntPtr.Zero, message, MAPI_LOGON_UI Or MAPI_DIALOG, 0)
        Finally
          allocated.ForEach(AddressOf Marshal.FreeHGlobal)
        End Try
      End Function

      Private Shared Function ToArray(Of T)(items As List(Of T), allocated As List(Of IntPtr)) As IntPtr
        If items.Count = 0 Then Return IntPtr.Zero
        Dim size = Marshal.SizeOf(GetType(T))
        Dim ptr = Marshal.AllocHGlobal(size * items.Count)
        allocated.Add(ptr)
        For i = 0 To items.Count - 1
          Marshal.StructureToPtr(items(i), ptr + i * size, False)
        Next
        Return ptr
      End Function

      Private Const MAPI_LOGON_UI As Integer = &H1
      Private Const MAPI_DIALOG As Integer = &H8

      <DllImport("MAPI32.DLL", CharSet:=CharSet.Ansi)>
      Private Shared Function MAPISendMail(session As IntPtr, hwnd As IntPtr, message As MapiMessage, flags As Integer, reserved As Integer) As Integer
      End Function

      <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
      Private Class MapiMessage
        Public Reserved As Integer
        Public Subject As String
        Public NoteText As String
        Public MessageType As String
        Public DateReceived As String
        Public ConversationID As String
        Public Flags As Integer
        Public Originator As IntPtr
        Public RecipCount As Integer
        Public Recips As IntPtr
        Public FileCount As Integer
        Public Files As IntPtr
      End Class

      <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
      Private Structure MapiRecipDesc
        Public Reserved As Integer
        Public RecipClass As Integer
        Public Name As String
        Public Address As String
        Public EIDSize As Integer
        Public EntryID As IntPtr
      End Structure

      <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
      Private Structure MapiFileDesc
        Public Reserved As Integer
        Public Flags As Integer
        Public Position As Integer
        Public PathName As String
        Public FileName As String
        Public FileType As IntPtr
      End Structure

    End Class

  End Class

End Namespace
