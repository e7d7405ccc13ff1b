''' <summary>
''' Mutable holder for status-bar text, tooltip text and integer progress.
''' </summary>
Public Class StatusBarInformation
    Public Property TextSelection As String
    Public Property TextToolTip As String
    Public Property ProgressValue As Integer
End Class
