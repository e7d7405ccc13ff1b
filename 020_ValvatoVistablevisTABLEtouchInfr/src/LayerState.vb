''' <summary>
''' Holds a layer's name and lock flag, starting with an empty name and unlocked.
''' </summary>
Public Class LayerState
    Public Sub New()
        Me.Name = ""
        Me.Locked = False
    End Sub

    Public Property Name As String
    Public Property Locked As Boolean


End Class
