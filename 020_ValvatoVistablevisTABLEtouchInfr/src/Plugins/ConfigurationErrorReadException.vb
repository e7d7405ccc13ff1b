' Exception that carries a message and can wrap the exception that caused it, raised for
' configuration read errors.
Option Strict On
Option Explicit On

Namespace Plugins
Public Class ConfigurationErrorReadException : Inherits Exception

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
End Class
End Namespace
