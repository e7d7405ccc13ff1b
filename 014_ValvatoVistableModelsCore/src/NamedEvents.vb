' Returns the named system event, creating it only when opening fails. An event that already
' exists keeps its own state and reset mode, and the arguments are ignored.
Imports System.Threading

Friend Class NamedEvents

    Public Shared Function OpenOrCreate(name As String, initialState As Boolean, mode As EventResetMode) As EventWaitHandle

        Dim e As EventWaitHandle = Nothing

        Try
            e = EventWaitHandle.OpenExisting(name)
        Catch ex As WaitHandleCannotBeOpenedException
            e = New EventWaitHandle(initialState, mode, name)
        End Try

        Return e

    End Function

End Class
