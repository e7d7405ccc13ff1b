' Concrete network holding a name and a ColorRGB. The constructors set neither, only the name, or
' both, and an unset colour keeps all channels at 0.
Namespace Model.Materialflow.Networks
    Public Class Network
        Implements INetwork

        Public Property Color As ColorRGB Implements INetwork.Color

        Public Property Name As String Implements INetwork.Name
        Public Sub New()

        End Sub

        Public Sub New(name As String)
            Me.Name = name
        End Sub
        Public Sub New(name As String, color As ColorRGB)
            Me.Name = name
            Me.Color = color
        End Sub
    End Class
End Namespace
