Imports System.Windows

Namespace Global.Valvato.UI.Wpf.Bugreport

  ''' <summary>
  ''' Was das Berichtsfenster zeigt und was der Benutzer darin wählt.
  ''' </summary>
  Public Class BugreportViewModel

    ''' <summary>True, wenn die Anwendung nach dem Bericht beendet wird.</summary>
    Public Property AppWillQuit As Boolean
    ''' <summary>True, wenn der Benutzer den Neustart wählen darf.</summary>
    Public Property ProvideOptionRestart As Boolean
    Public Property Restart As Boolean
    Public Property BugDetails As String
    ''' <summary>OK heißt: den Bericht senden.</summary>
    Public Property Result As MessageBoxResult = MessageBoxResult.None
    Public Property Comment As String = ""
    Public Property SendPersonalInfo As Boolean

  End Class

End Namespace
