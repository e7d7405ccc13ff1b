Namespace Utils
''' <summary>
''' Only shared members. The private constructor prevents instances.
''' </summary>
Public NotInheritable Class ProcessUtils
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Starts a process that can be cancelled through a cancellation token.
    ''' </summary>
    ''' <param name="file">the relative or absolute path to the file that represents the application to run.</param>
    ''' <param name="args">the arguments with which to start the application.</param>
    ''' <param name="cancellationTokenSource">cancellationTokenSource-object which can be used to cancel process from outer.</param>
    ''' <returns>true if no error occured and process hasn't been cancelled.</returns>
    Public Shared Function StartCancellableProcess(file As String, args As String, cancellationTokenSource As System.Threading.CancellationTokenSource) As Boolean
        ' UseShellExecute must be False for standard output to be redirected.
        Dim processInfo = New ProcessStartInfo With {
            .FileName = file,
            .CreateNoWindow = True,
            .RedirectStandardOutput = True,
            .UseShellExecute = False,
            .Arguments = args
        }

        Dim errorCode As Integer = 0

        Using myProcess As New Process With {
            .StartInfo = processInfo
        }
        ' Fires on a background thread once per output line. Data is Nothing when the stream ends.
        ' The event is shared, so handlers receive output from every running process and can use
        ' the token source to tell them apart.
        AddHandler myProcess.OutputDataReceived, Sub(s, e)
                                                     RaiseEvent OutputReceived(e.Data, cancellationTokenSource)
                                                 End Sub

        Try
            myProcess.Start()
        Catch ex As Exception
            ' A start failure shows a modal message box and blocks this thread until it is
            ' dismissed.
            MsgBox(ex.ToString() & vbCr & vbLf & file & vbCr & vbLf & args)
            Return False
        End Try
        ' Asynchronous reading can only begin after Start.
        myProcess.BeginOutputReadLine()

        ' ownsHandle False keeps disposal from closing the handle owned by Process. The handle is
        ' attached to an event so WaitAny can wait on exit and cancellation together.
        Using processWaitHandle As New Microsoft.Win32.SafeHandles.SafeWaitHandle(myProcess.Handle, False),
              processExitEvent As New Threading.ManualResetEvent(False)
            processExitEvent.SafeWaitHandle = processWaitHandle

            ' Blocks the caller with no timeout. Index 0 means the process exited, index 1 means
            ' cancellation.
            Dim index As Integer = Threading.WaitHandle.WaitAny(New Threading.WaitHandle() {processExitEvent, cancellationTokenSource.Token.WaitHandle})

            If index = 1 Then
                ' cancellationToken was cancelled, kill process
                Try
                    ' A polite close comes first and the process gets one second before it is
                    ' killed. Errors are ignored, since the process may already have exited.
                    myProcess.CloseMainWindow()
                Catch ex As Exception
                End Try
                System.Threading.Thread.Sleep(1000)
                Try
                    myProcess.Kill()
                Catch ex As Exception
                End Try

                Return False
            End If

            'The handle-based wait returned, so the process has exited. WaitForExit only lets the redirected output finish.
            Try
                ' If reading the exit code fails, errorCode stays 0.
                myProcess.WaitForExit()
                errorCode = myProcess.ExitCode
            Catch ex As Exception
            End Try
        End Using
        End Using

        ' Cancellation requested after the process exited still yields False.
        Return Not cancellationTokenSource.Token.IsCancellationRequested And errorCode = 0
    End Function

    Public Delegate Sub OutputReceivedEventHandler(ByVal msg As String, ByVal cts As System.Threading.CancellationTokenSource)

    Public Shared Event OutputReceived As OutputReceivedEventHandler
End Class
End Namespace
