' Describes one menu entry as plain settable data, plus the ICommand that runs when the entry is
' chosen.
Imports System.Windows.Input
Imports System.Windows.Media.Imaging


Namespace Gui
	Public Interface IMenuItem
		Property Name As String
		Property ViewName As String
		Property Position As Integer
		Property Visibility As Boolean
		Property Icon As BitmapImage
		Property Command As ICommand

	End Interface
End Namespace
