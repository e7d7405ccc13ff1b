Imports System.Threading
Imports System.Reflection
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Globalization
Imports System.DirectoryServices.AccountManagement
Imports System.Windows
Imports System.Windows.Threading
Imports Valvato.UI.Wpf.Bugreport

Namespace ExceptionHandling

  ''' <summary>
  ''' Class handling exception for the application and report an occured exception to an MSI managed e.G. RMS or SCCM
  ''' </summary>
  ''' <remarks>
  ''' For use it's mendatory to initialize the exception handling in application.xaml like that:
  ''' <para>
  '''   < code >
  '''     &lt;Application.Resources&gt;
  '''       &lt;ExceptionHandler:ExceptionHandlerApplication x:Key="ExceptionHandlerApplication"/&gt;
  '''     &lt;/Application.Resources&gt;
  '''   </code>
  '''</para>
  ''' </remarks>
  Public Class ExceptionHandler

    Private Shared _instance As ExceptionHandler

    Private _AdditionalInfo As String

    Public Property AdditionalInfo As String
      Get
        Return _AdditionalInfo
      End Get
      Set(value As String)
        _AdditionalInfo = value
      End Set
    End Property

    Private _AdditionalInfos As Dictionary(Of String, String) = New Dictionary(Of String, String)
    Public Property AdditionalInfos As Dictionary(Of String, String)
      Get
        Return _AdditionalInfos
      End Get
      Set(value As Dictionary(Of String, String))
        _AdditionalInfos = value
      End Set
    End Property


    Private _reportInProgress As Boolean
    Private Property reportInProgress As Boolean
      Get
        Return _reportInProgress
      End Get
      Set(value As Boolean)
        SyncLock _myLock
          _reportInProgress = value
        End SyncLock
      End Set
    End Property

    ''' <summary>
    ''' Handles the exceptions while during the startup of the application, 
    ''' This handler is mendatory because there is currently no UI for the Wpf.BugreportViewModel neither it's possible to restart the apps
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' after displaying the exception-details and let the user send the report the (startup at least the configurationhandler) needs to be terminated 
    ''' so during the startup - after the configuration loaded the install-properties a restart could be implemented. 
    ''' due to the fact that during the startup the configurationhandler could not initialized properly which means that the exception handler know only few (default values)
    ''' </remarks>
    Public Sub HandleThreadException(sender As Object, e As ThreadExceptionEventArgs, Optional proceedArgs As ExceptionHandlerArgs = Nothing)

      ' While one report is in progress, any further exception from any source is only written to
      ' the log. This keeps a second dialog from opening on top of the first and stops a failing
      ' dialog from recursing into itself.
      If reportInProgress Then
        Try
          LogException(e.Exception)
        Catch ex As Exception
        End Try
        Exit Sub
      End If

      Try
        reportInProgress = True
        ProceedException(e.Exception, False, proceedArgs)
        reportInProgress = False
        Exit Sub

      Catch ex As Exception

        Try
          BugReporter.WriteErrorLog(BugReporter.DetailsFromException(ex, Nothing).Item1)
        Catch
        End Try

        Exit Sub

      Finally
        ' Resets the flag even when ProceedException throws. Without this a single failure would
        ' downgrade every later crash to logging only.
        reportInProgress = False
      End Try

    End Sub

    ''' <summary>
    ''' Handles the Unhandled exceptions
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <param name="proceedArgs">gives the Exceptionhandler the ability to restart and receive the usercomments</param>
    ''' <remarks>
    ''' </remarks>
    Public Sub HandleUnhandledException(sender As Object, e As UnhandledExceptionEventArgs, Optional proceedArgs As ExceptionHandlerArgs = Nothing)

      If reportInProgress Then
        Try
          LogException(CType(e.ExceptionObject, Exception))
        Catch ex As Exception
        End Try
        Exit Sub
      End If

      Try
        reportInProgress = True
        ProceedException(CType(e.ExceptionObject, Exception), False, proceedArgs)
        reportInProgress = False
        Exit Sub

      Catch ex As Exception

        Try
          BugReporter.WriteErrorLog(BugReporter.DetailsFromException(ex, Nothing).Item1)
        Catch
        End Try

        Exit Sub

      Finally
        reportInProgress = False
      End Try
    End Sub

    ''' <summary>
    ''' Handles the exceptions while during the startup of the application, 
    ''' This handler is mendatory because there is currently no UI for the Wpf.BugreportViewModel neither it's possible to restart the apps
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' after displaying the exception-details and let the user send the report the (startup at least the configurationhandler) needs to be terminated 
    ''' so during the startup - after the configuration loaded the install-properties a restart could be implemented. 
    ''' due to the fact that during the startup the configurationhandler could not initialized properly which means that the exception handler know only few (default values)
    ''' </remarks>
    Public Sub HandleDispatcherException(sender As Object, e As DispatcherUnhandledExceptionEventArgs, Optional proceedArgs As ExceptionHandlerArgs = Nothing)


      If reportInProgress Then
        Try
          LogException(e.Exception)
        Catch ex As Exception
        End Try
        Exit Sub
      End If

      Try
        reportInProgress = True
        ProceedException(e.Exception, False, proceedArgs)
        reportInProgress = False
        Exit Sub

      Catch ex As Exception

        Try
          BugReporter.WriteErrorLog(BugReporter.DetailsFromException(ex, Nothing).Item1)
        Catch
        End Try

        Exit Sub

      Finally
        reportInProgress = False
      End Try

    End Sub

    ''' <summary>
    ''' Handles the Task-exceptions
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Sub HandleTaskException(sender As Object, e As UnobservedTaskExceptionEventArgs, Optional proceedArgs As ExceptionHandlerArgs = Nothing)

      If reportInProgress Then
        Try
          LogException(e.Exception)
        Catch ex As Exception
        End Try
        Exit Sub
      End If

      Try
        reportInProgress = True
        ProceedException(e.Exception, False, proceedArgs)
        reportInProgress = False
        Exit Sub

      Catch ex As Exception

        Try
          BugReporter.WriteErrorLog(BugReporter.DetailsFromException(ex, Nothing).Item1)
        Catch
        End Try

        Exit Sub

      Finally
        reportInProgress = False
      End Try

    End Sub

    ''' <summary>
    ''' should be used to log exceptiion which where previously handeled and the app is still running (no crash)
    ''' </summary>
    ''' <param name="ex"></param>
    ''' <remarks></remarks>
    Public Sub LogException(ex As Exception)
      ' A failure while logging is itself logged once. A second failure is swallowed, so this
      ' never throws.
      Try
        BugReporter.WriteErrorLog(BugReporter.DetailsFromException(ex, Nothing).Item1)
      Catch ex2 As Exception
        Try
          BugReporter.WriteErrorLog(BugReporter.DetailsFromException(ex2, Nothing).Item1)
        Catch
        End Try
      End Try
    End Sub

    ''' <summary>
    ''' should be used to send handeled - not crashing - exceptions to the webserver
    ''' </summary>
    ''' <param name="ex"></param>
    ''' <remarks></remarks>
    Public Sub LogAndSendException(ex As Exception)
      Try
        ' justLogAndSend True shows the dialog without quitting and returns to the caller
        ' afterwards.
        ProceedException(ex, True, Nothing)
      Catch ex2 As Exception
        Try
          BugReporter.WriteErrorLog(BugReporter.DetailsFromException(ex2, Nothing).Item1)
        Catch
        End Try
      End Try
    End Sub



    ''' <summary>
    ''' Backingfield for the restart client defined the default.
    ''' </summary>
    ''' <remarks></remarks>
    Dim _applicationToRestart As ProcessStartInfo = DefaultApplicationToRestart

    ''' <summary>
    ''' Return the custom application to restart or the default restart application.
    ''' </summary>
    ''' <value>The application to restart.</value>
    ''' <remarks></remarks>
    Public Property ApplicationToRestart As System.Diagnostics.ProcessStartInfo
      Get
        Return _applicationToRestart
      End Get
      Set(value As ProcessStartInfo)
        _applicationToRestart = value
      End Set
    End Property

    ''' <summary>
    ''' Return the default Application which restarts the application once if the ExceptionHandler is used without custom configuration
    ''' </summary>
    ''' <value>The default application to restart.</value>
    ''' <remarks></remarks>
    Private ReadOnly Property DefaultApplicationToRestart As ProcessStartInfo
      Get
        ' Evaluated by the field initializer when the singleton is constructed. Settings must be
        ' readable at the first GetInstance call, and later changes to VttApplicationPath are not
        ' picked up.
        Return New ProcessStartInfo(Path.Combine(PublicSettingsProperty.Settings.VttApplicationPath, "bin", "vistableupdater.exe"), "-force")
      End Get
    End Property

    ''' <summary>
    ''' The Constructor for the ExceptionHandler(private because the class shout be used as Singleton to prevent multiplie exception handling)
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Each step has its own Try, so a failure in logging, the dialog, sending or restarting does
    ''' not stop the steps after it. With justLogAndSend set, the process keeps running: there is no
    ''' quit, restart, updater, website or shutdown.
    ''' </summary>
    Private Sub ProceedException(ex As Exception, Optional justLogAndSend As Boolean = False, Optional proceedArgs As ExceptionHandlerArgs = Nothing)

      ' Defaults used when no ExceptionHandlerArgs are passed: restart, offer restart, and show
      ' the website unless a debugger is attached.
      Dim restart = True
      Dim provideRestart As Boolean = True
      Dim showSupportWebsite As Boolean = True
      If Debugger.IsAttached Then
        showSupportWebsite = False
      End If
      Dim processToRestart As ProcessStartInfo = Nothing
      If proceedArgs IsNot Nothing Then
        provideRestart = proceedArgs.ProvideUserTheOptionToRestart

        showSupportWebsite = proceedArgs.ShowSupportWebsite
        restart = proceedArgs.Restart
        processToRestart = proceedArgs.ProcessToRestart
      End If

      Try

        If ex Is Nothing Then Exit Sub
        ' Compares the exact runtime type name, so derived exception types do not match. Out of
        ' memory returns straight away, without a report, restart or shutdown, because building
        ' the dialog could fail again.
        If (ex.GetType().ToString() = "System.OutOfMemoryException") Then
          Try
            Windows.MessageBox.Show(Localization.Strings.outOfMemory, Assembly.GetEntryAssembly().FullName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
          Catch
          End Try
          Try
            BugReporter.WriteErrorLog(BugReporter.DetailsFromException(ex, Nothing).Item1)
          Catch
          End Try
          Exit Sub
        Else
          If (ex.GetType().ToString() = "System.Runtime.InteropServices.COMException") Then
            ' Unlike the out-of-memory case, this branch only warns and logs, then falls through
            ' to the normal report dialog. The error log is written a second time further down.
            If (ex.ToString().Contains("RPC_E_SERVERFAULT") OrElse ex.ToString().Contains("0x800706BA")) Then
              Try
                Windows.MessageBox.Show(Localization.Strings.RPC_E_SERVERFAULT + vbCrLf + "support@support-portal.example", Assembly.GetEntryAssembly().FullName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
              Catch
              End Try
              Try
                BugReporter.WriteErrorLog(BugReporter.DetailsFromException(ex, Nothing).Item1)
              Catch
              End Try
            End If
          ElseIf (ex.GetType().ToString() = "System.InvalidCastException" OrElse ex.GetType().ToString() = "System.Exception" OrElse ex.GetType().ToString() = "System.Reflection.TargetInvocationException") Then
            If (ex.ToString().Contains("Visio.IV") OrElse ex.ToString().Contains("TYPE_E_LIBNOTREGISTERED")) Then
              Try
                Windows.MessageBox.Show(Localization.Strings.corruptVisio + vbCrLf + "support@support-portal.example", Assembly.GetEntryAssembly().FullName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
              Catch
              End Try
              Try
                BugReporter.WriteErrorLog(BugReporter.DetailsFromException(ex, Nothing).Item1)
              Catch
              End Try
            End If
          End If
        End If

        Dim mailtitle As String = ex.ToString()
        ' Defaults to ("", 0) so that a failing DetailsFromException still leaves a valid
        ' importance value of 0. mailtitle keeps the full ex.ToString() text in that case.
        Dim bugDetails = Tuple.Create("", 0)

        Try
          bugDetails = BugReporter.DetailsFromException(ex, AdditionalInfo)

          ' Dictionary.Add throws if "Email" is already present, for example on a second report
          ' from the same singleton. The empty Catch swallows that, and bugDetails keeps its value
          ' because it is assigned first.
          AdditionalInfos.Add("Email", UserPrincipal.Current.EmailAddress)

        Catch
        End Try

        Dim importance As Integer = bugDetails.Item2
        Try
          mailtitle = bugDetails.Item1 + vbCrLf + AdditionalInfo
        Catch
        End Try
        Dim errorlogPath As String = String.Empty

        Try
          errorlogPath = BugReporter.WriteErrorLog(mailtitle)
        Catch
        End Try

        Dim mbResult As MessageBoxResult = MessageBoxResult.None
        Dim comment As String = ""
        Dim sendPersonalInfo As Boolean = False

        Try

          Dim bugreportViewModel As BugreportViewModel
          Dim bugreportWindow As MainWindow

          bugreportViewModel = New BugreportViewModel()

          If justLogAndSend Then
            bugreportViewModel.AppWillQuit = False
            bugreportViewModel.ProvideOptionRestart = False
          Else
            bugreportViewModel.ProvideOptionRestart = provideRestart
            bugreportViewModel.AppWillQuit = True
          End If

          bugreportViewModel.Restart = restart
          bugreportViewModel.BugDetails = BugReporter.BugDetailsForUser(ex, AdditionalInfos)

          Dim sinceYears As Integer = 0
          Try
            ' TotalDays / 365 is rounded by CInt with banker's rounding, so a build 2.4 years old
            ' gives 2 and passes, 2.6 years gives 3 and 2.5 gives 2. The effective cut-off is
            ' therefore just over two and a half years. If the build date cannot be read,
            ' sinceYears stays 0 and the check never fires.
            sinceYears = CInt(DateTime.Now.Subtract(CType(ApplicationExtensions.GetBuildDate(Assembly.GetEntryAssembly()), Date)).TotalDays / 365)

          Catch

          End Try

          'If it's too old, no proper reporting
          If (sinceYears > 2) Then
            ' ShutdownApp ends the process with Environment.Exit, so for an old build no report
            ' dialog is shown and nothing is sent.
            MsgBox(Localization.Strings.oldSoftware + vbCrLf + "support@support-portal.example", MsgBoxStyle.Exclamation)
            Try
              ShutdownApp()
            Catch
            End Try
          End If

          Dim class0Guid As String = "000D0700-0000-0000-C000-000000000046"
          Dim class1Guid As String = "000D072C-0000-0000-C000-000000000046"
          Dim serverExecutionError As String = "0x8002801D"

          ' Shutdown happens only when AdditionalInfo contains one of the two class GUIDs and also
          ' the error code. Either on its own is not enough.
          If Not String.IsNullOrEmpty(AdditionalInfo) Then
            If (AdditionalInfo.Contains(class0Guid) OrElse AdditionalInfo.Contains(class1Guid)) Then
              If (AdditionalInfo.Contains(serverExecutionError)) Then
                MsgBox(Localization.Strings.corruptVisio + vbCrLf + "support@support-portal.example", MsgBoxStyle.Exclamation)
                Try
                  ShutdownApp()
                Catch
                End Try
              End If
            End If
          End If

          If Not String.IsNullOrEmpty(AdditionalInfo) AndAlso AdditionalInfo.Contains("VisioVersionExecutable=12.0.") Then
            MsgBox(Localization.Strings.Visio2007NotSupportedMessage + vbCrLf + "support@support-portal.example", MsgBoxStyle.Exclamation)
            Try
              ShutdownApp()
            Catch
            End Try
          End If

          ' These version matches only warn. Unlike the checks above, they do not shut down, and
          ' the report dialog still follows.
          If Not String.IsNullOrEmpty(AdditionalInfo) Then
            If (AdditionalInfo.Contains("14.0.4756.1000") OrElse AdditionalInfo.Contains("14.0.7100.5000")) Then
              If (AdditionalInfo.Contains("14.0.4756.1000")) Then
                MsgBox(Localization.Strings.Visio2010NoServicePackInstalledMessage + vbCrLf + "support@support-portal.example", MsgBoxStyle.Exclamation)

              ElseIf (AdditionalInfo.Contains("14.0.7100.5000")) Then
                MsgBox(Localization.Strings.Visio2010NoServicePack2InstalledMessage + vbCrLf + "support@support-portal.example", MsgBoxStyle.Exclamation)
              End If
            End If
          End If

          bugreportWindow = Nothing
          'Umschalten vom Thread-ApartmentState::Application.Current.Dispatcher kann nicht aufgerufen werden, da der Thread-ApartmentState auf MTA festgelegt ist. 
          'Depend on UI-Thread
          Try
            'Visual Studio will prompt you about this exception by default, but it's annoying, and can be disabled through Debug > Exceptions ( Ctrl + Alt + E ). Expand Managed Debugging Assistants node and uncheck ContextSwitchDeadlock.
            bugreportWindow = New MainWindow(bugreportViewModel)
          Catch ex3 As Exception
            Try
              Application.Current.Dispatcher.Invoke(
                Sub()
                  Try
                    bugreportWindow = New MainWindow(bugreportViewModel)
                  Catch ex32 As Exception
                  End Try
                End Sub)
            Catch
            End Try
          End Try

          Try
            ' Dispatcher.Invoke blocks until the modal dialog closes, so the view-model results
            ' read afterwards reflect the user's choice. If no window could be created, ShowDialog
            ' fails silently and nothing is sent.
            Application.Current.Dispatcher.Invoke(
              Sub()
                Try
                  bugreportWindow.ShowDialog()
                Catch
                End Try
              End Sub)
          Catch ex3 As Exception
            ' Fallback if Application.Current.Dispatcher.Invoke is not possible due to crosthread
            Try
              bugreportWindow.ShowDialog()
            Catch
            End Try
          End Try

          'when justLogAndSend is true the app continues like nothing happened
          If justLogAndSend = True Then
            ' A log-and-send call must never restart, whatever the user ticked in the dialog.
            bugreportViewModel.Restart = False
          End If

          mbResult = bugreportViewModel.Result
          restart = bugreportViewModel.Restart
          comment = bugreportViewModel.Comment
          sendPersonalInfo = bugreportViewModel.SendPersonalInfo

          mailtitle = mailtitle + vbCrLf + Localization.Strings.comment + ": " + comment

          Try
            Application.Current.Dispatcher.Invoke(
              Sub()
                Try
                  bugreportWindow.Close()
                Catch
                End Try
              End Sub)
          Catch
            Try
              bugreportWindow.Close()
            Catch
            End Try
          End Try

        Catch ex2 As Exception
          Try
            BugReporter.WriteErrorLog(BugReporter.DetailsFromException(ex2, Nothing).Item1)
          Catch
          End Try

        End Try

        ' The report is sent only when the user confirmed with OK. The two catches leave
        ' reportsuccesfull False on any failure, which triggers the e-mail fallback below.
        If mbResult = MessageBoxResult.OK Then
          Dim reportsuccesfull As Boolean = False
          Try
            reportsuccesfull = BugReporter.ReportBugOnceJson(ex, AdditionalInfos, sendPersonalInfo, sendPersonalInfo, comment, importance)
          Catch argEx As ArgumentNullException

          Catch webEx As WebException

          Catch otherEx As Exception

          End Try

          ' Returns "" on any failure. File.Exists("") is False, so the zip attachment is then
          ' simply skipped.
          Dim logpath As String = CollectAndCompactLogs()

          If reportsuccesfull = False Then
            Try
              Windows.MessageBox.Show(Localization.Strings.reportSendFailed + vbCrLf + errorlogPath, Localization.Strings.transferFailed, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Catch
            End Try
            Try
              Dim mailer As BugReporter.MAPI = New BugReporter.MAPI()
              mailer.AddRecipientTo("support@support-portal.example")
              Dim isLogAdded As Boolean = False
              If (File.Exists(errorlogPath)) Then
                mailer.AddAttachment(errorlogPath)
                isLogAdded = True
              End If
              If (File.Exists(logpath)) Then
                mailer.AddAttachment(logpath)
                isLogAdded = True
              End If
              ' The mail popup opens only when at least one log file could be attached.
              If isLogAdded Then
                mailer.SendMailPopup(Localization.Strings.bugreport, Localization.Strings.pleaseSendThisMessage + vbCrLf + vbCrLf + comment)
              End If
            Catch mailEx As Exception
              Try
                BugReporter.WriteErrorLog(BugReporter.DetailsFromException(mailEx, Nothing).Item1)
              Catch
              End Try

            End Try

          End If

        End If

        If (restart = True) Then
          Try

            Dim restartInfo = New System.Diagnostics.ProcessStartInfo
            restartInfo.FileName = Environment.GetCommandLineArgs(0) ' The item(0) is the name of your application.exe   
            Dim allMyArgs As String = String.Empty
            For i = 1 To UBound(Environment.GetCommandLineArgs) ' Loop through our CommandLineArgs   
              ' Quoted, with backslashes before a quote doubled and inner quotes escaped, so each argument comes back whole.
              allMyArgs = allMyArgs + """" + RegularExpressions.Regex.Replace(Environment.GetCommandLineArgs(i), "(\\*)(""|$)", Function(m) m.Groups(1).Value + m.Groups(1).Value + If(m.Groups(2).Length > 0, "\""", "")) + """ "
            Next
            restartInfo.Arguments = allMyArgs ' The first item will be your Application.exe a (dos) space (" ") and then the arguments.   

            Dim p As New System.Diagnostics.Process()
            p.StartInfo = restartInfo
            ' Both relaunches are gated by RestartDisabled. The current executable is restarted
            ' with its original arguments, each quoted, joined by single spaces with a trailing space.
            If Not GlobalRestartBehaviour.RestartDisabled Then
              p.Start()
            End If
          Catch

          End Try

        End If

        'after the maybe restarted application is running again it will crash again immedeatly if it keeps the current process parameters
        If processToRestart IsNot Nothing Then
          ' Must be set before the updater start below reads ApplicationToRestart. The value stays
          ' on the singleton for every later report.
          ApplicationToRestart = processToRestart
        End If

        If justLogAndSend = False Then
          If restart Then
            Try

              ' Keeps the updater from starting a second copy of itself when it is the process
              ' that crashed.
              If Not Environment.GetCommandLineArgs(0).ToLower.Contains("vistableupdater.exe") Then
                Try
                  If Not GlobalRestartBehaviour.RestartDisabled Then
                    Process.Start(ApplicationToRestart)
                  End If
                Catch startEx As Exception
                End Try
              End If
            Catch

            End Try
          End If
        End If

        If justLogAndSend = False Then
          ' The debugger is checked again here, so ExceptionHandlerArgs cannot turn the website on
          ' while debugging.
          If showSupportWebsite AndAlso Not Debugger.IsAttached Then
            Try
              Dim useropentime As DateTime = Date.MinValue
              Dim filename = "support.visit"
              ' The timestamp file limits the support page to one opening per 30 minutes per user.
              ' A missing file reads as empty text, which, like an unparsable value, becomes
              ' MinValue and opens it.
              Dim useropentimeStr = Valvato.Core.IO.File.ReadTextFile(Path.Combine(ApplicationExtensions.GetLocalUserAppDataPath(), filename), Encoding.Default)
              Try
                useropentime = DateTime.Parse(useropentimeStr, CultureInfo.InvariantCulture)
              Catch
                useropentime = Date.MinValue
              End Try

              ' Example: last visit 10:00 and a crash at 10:20 is 20 minutes, so the page is
              ' skipped. A crash at 10:31 opens it.
              If DateTime.Now.Subtract(useropentime).TotalMinutes >= 30 Then
                Dim noBrowser As Boolean = False
                Try
                  'this needs to be triggered by UI thread as it starts an new window
                  System.Diagnostics.Process.Start("www.support-portal.example/support")
                Catch
                  noBrowser = True
                End Try
                If noBrowser = False Then
                  ' The timestamp is written only when starting the browser succeeded, so a failed
                  ' attempt is retried on the next crash. Invariant culture keeps the write and
                  ' the parse above consistent.
                  Valvato.Core.IO.File.WriteTextFile(Path.Combine(ApplicationExtensions.GetLocalUserAppDataPath(), filename), DateTime.Now.ToString(CultureInfo.InvariantCulture), Nothing)
                End If
              End If
            Catch

            End Try
          End If
        End If

        If justLogAndSend = False Then
          Try
            ' Shutdown goes through the dispatcher where one exists. A missing Application.Current
            ' throws, and the direct call takes over.
            Application.Current.Dispatcher.Invoke(
                  Sub()
                    Try
                      ShutdownApp()
                    Catch

                    End Try
                  End Sub)
          Catch ex3 As Exception
            Try
              ShutdownApp()
            Catch ex4 As Exception
            End Try
          End Try
        End If

      Catch fatalEx As Exception

        Try
          MessageBox.Show(Localization.Strings.fatal + vbCrLf + fatalEx.ToString(), Assembly.GetEntryAssembly().FullName, MessageBoxButton.OK, MessageBoxImage.Error)
          Try
            BugReporter.WriteErrorLog(BugReporter.DetailsFromException(fatalEx, Nothing).Item1)
          Catch
          End Try

        Finally
          ' Whatever failed above, a crash report (not log-and-send) always ends with shutdown.
          If justLogAndSend = False Then
            Try
              Application.Current.Dispatcher.Invoke(
                  Sub()
                    Try
                      ShutdownApp()
                    Catch

                    End Try
                  End Sub)
            Catch ex3 As Exception
              Try
                ShutdownApp()
              Catch ex4 As Exception
              End Try
            End Try
          End If
        End Try

      End Try

    End Sub

    Private Sub ShutdownApp()
      Try
        ' SEM_NOGPFAULTERRORBOX suppresses the Windows fault dialog if the process faults while
        ' exiting. SetErrorMode replaces the previous mode rather than adding to it.
        Me.ToggleCustomErrorMode()
      Catch
      End Try
      Try
        ' The exit code is always 0, even after a crash.
        Environment.[Exit](0)
      Catch

      End Try

    End Sub

    Private Declare Function SetErrorMode Lib "kernel32" (ByVal uMode As ErrorModes) As ErrorModes

    Private Sub ToggleCustomErrorMode()
      SetErrorMode(ErrorModes.SEM_NOGPFAULTERRORBOX)
    End Sub

    Public Class ExceptionHandlerArgs
      Public Sub New()

      End Sub
      Public Property JustLogAndSend As Boolean = False

      Public Property Restart As Boolean = True

      Public Property ProvideUserTheOptionToRestart As Boolean = True
      Public Property ShowSupportWebsite As Boolean = True
      Property ProcessToRestart As ProcessStartInfo = Nothing
    End Class

    Public Class ExceptionData

      Public Sub New(ByVal ex As Exception)
        secondaryUiOrWorkerThreadException = ex
      End Sub

      Friend secondaryUiOrWorkerThreadException As Exception

    End Class
    Public Shared Function DispatchExceptionToMainUIThread(ByVal arg As Object) As Object
      ' Always throws. The original exception survives only as text in the message of a plain
      ' System.Exception.
      Throw New Exception(DirectCast(arg, ExceptionData).secondaryUiOrWorkerThreadException.ToString())
    End Function

    Private Function CollectAndCompactLogs() As String
      Try
        ' GetFiles throws if either directory is missing, which yields "".
        Dim internalLogFiles As List(Of String) = Directory.GetFiles(PublicSettingsProperty.Settings.LoggingPath, "*.log", SearchOption.AllDirectories).ToList
        Dim userAppDataLogFiles = Directory.GetFiles(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), ApplicationExtensions.GetCompanyName(Assembly.GetExecutingAssembly())), "*.log", SearchOption.AllDirectories)

        Dim allLogFiles As New List(Of String)
        allLogFiles.AddRange(internalLogFiles)
        allLogFiles.AddRange(userAppDataLogFiles)
        ' The GUID file name keeps repeated crashes from overwriting each other's zip in the temp
        ' folder.
        Dim zipLogFileName As String = Strings.NewGuid() + "_logs.zip"
        Try
          IO.Zip.ZipFiles(allLogFiles, zipLogFileName, Path.GetTempPath(), Nothing)
        Catch ex As Exception

          Return ""
        End Try

        If File.Exists(Path.Combine(Path.GetTempPath(), zipLogFileName)) Then
          Return Path.Combine(Path.GetTempPath(), zipLogFileName)
        Else
          Return ""
        End If
      Catch ex As Exception
        Return ""
      End Try


    End Function

    ''' <summary>
    ''' Instance of the ExceptionHandler
    ''' </summary>
    ''' <value>The instance.</value>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property GetInstance() As ExceptionHandler
      Get
        ' Created on first access. The private constructor makes this the only way to get an
        ' instance.
        If _instance Is Nothing Then
          _instance = New ExceptionHandler()
        End If

        Return _instance
      End Get
    End Property

    ''' <summary>
    ''' Used only by the reportInProgress setter.
    ''' </summary>
    Private _myLock As Object = New Object

    Private Enum ErrorModes As UInteger
      SYSTEM_DEFAULT = &H0UI
      SEM_FAILCRITICALERRORS = &H1UI
      SEM_NOALIGNMENTFAULTEXCEPT = &H4UI
      SEM_NOGPFAULTERRORBOX = &H2UI
      SEM_NOOPENFILEERRORBOX = &H8000UI
    End Enum

  End Class

End Namespace
