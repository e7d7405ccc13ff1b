''' <summary>
''' Holds menu button actions and a name; both start empty rather than Nothing.
''' </summary>
Public Class DynamicMenuSettingsImpl

    Public Property DynamicMenuItems As List(Of ButtonAction) = New List(Of ButtonAction)
    Public Property NameOfFirstObjectInSelection As String = String.Empty

End Class
