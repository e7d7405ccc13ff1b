Imports System.Windows

Namespace Global.Valvato.UI.Wpf.Bugreport

  ''' <summary>
  ''' What the report window shows and what the user chooses in it.
  ''' </summary>
  Public Class BugreportViewModel

    ''' <summary>True when the application ends after the report.</summary>
    Public Property AppWillQuit As Boolean
    ''' <summary>True when the user may choose a restart.</summary>
    Public Property ProvideOptionRestart As Boolean
    Public Property Restart As Boolean
    Public Property BugDetails As String
    ''' <summary>OK means: send the report.</summary>
    Public Property Result As MessageBoxResult = MessageBoxResult.None
    Public Property Comment As String = ""
    Public Property SendPersonalInfo As Boolean

  End Class

End Namespace
