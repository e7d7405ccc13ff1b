Imports System.Windows
Imports System.Windows.Controls

Namespace Global.Valvato.UI.Wpf.Bugreport

  ''' <summary>
  ''' The report window: shows the error details, takes a comment and the user's choice, and sets
  ''' <see cref="BugreportViewModel.Result"/> (OK = send, Cancel = don't send).
  ''' </summary>
  Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Builds the whole window in code; control values are taken from the view model once here and
    ''' written back only when a button is clicked, so closing through the title bar leaves Result
    ''' at None.
    ''' </summary>
    Public Sub New(viewModel As BugreportViewModel)
      Title = "Bug report"
      Width = 560
      SizeToContent = SizeToContent.Height
      WindowStartupLocation = WindowStartupLocation.CenterScreen
      Dim details As New TextBox With {.Text = viewModel.BugDetails, .IsReadOnly = True, .Height = 160, .TextWrapping = TextWrapping.Wrap, .VerticalScrollBarVisibility = ScrollBarVisibility.Auto}
      Dim comment As New TextBox With {.Text = viewModel.Comment, .AcceptsReturn = True, .Height = 80, .TextWrapping = TextWrapping.Wrap}
      Dim personal As New CheckBox With {.Content = "Send my user name and e-mail address", .IsChecked = viewModel.SendPersonalInfo}
      ' When ProvideOptionRestart is False the box is collapsed, yet its value is still copied
      ' back, so Restart keeps its initial value.
      Dim restart As New CheckBox With {.Content = "Restart the application", .IsChecked = viewModel.Restart,
        .Visibility = If(viewModel.ProvideOptionRestart, Visibility.Visible, Visibility.Collapsed)}
      Dim send As New Button With {.Content = "Send", .IsDefault = True, .Width = 100, .Margin = New Thickness(4)}
      ' The cancel button is labelled Quit when the application ends afterwards, otherwise Close;
      ' either way it yields Cancel.
      Dim cancel As New Button With {.Content = If(viewModel.AppWillQuit, "Quit", "Close"), .IsCancel = True, .Width = 100, .Margin = New Thickness(4)}
      ' Every view-model field is written before Close, so the caller reads a complete choice once
      ' the window is gone; IsChecked is a nullable Boolean and comparing it with True turns an
      ' unset box into False.
      Dim choose = Sub(result As MessageBoxResult)
                     viewModel.Result = result
                     viewModel.Comment = comment.Text
                     viewModel.SendPersonalInfo = personal.IsChecked = True
                     viewModel.Restart = restart.IsChecked = True
                     Close()
                   End Sub
      ' IsDefault and IsCancel also route Enter and Escape to these handlers.
      AddHandler send.Click, Sub() choose(MessageBoxResult.OK)
      AddHandler cancel.Click, Sub() choose(MessageBoxResult.Cancel)
      Dim buttons As New StackPanel With {.Orientation = Orientation.Horizontal, .HorizontalAlignment = HorizontalAlignment.Right}
      buttons.Children.Add(send)
      buttons.Children.Add(cancel)
      Dim panel As New StackPanel With {.Margin = New Thickness(8)}
      ' The array order is the top-to-bottom order of the controls in the window.
      For Each element As UIElement In {details, New Label With {.Content = Valvato.Core.Localization.Strings.comment}, comment, personal, restart, buttons}
        panel.Children.Add(element)
      Next
      Content = panel
    End Sub

  End Class

End Namespace
