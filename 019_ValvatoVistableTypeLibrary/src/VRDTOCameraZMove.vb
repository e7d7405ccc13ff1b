''' <summary>
''' Carries a camera height in whole millimetres, so fractional heights cannot be expressed.
''' </summary>
<Serializable>
Public Class VRDTOCameraZMove

    Public Property PositionZMillimeters As Integer

    Public Sub New(positionZMillimeters As Integer)
        Me.PositionZMillimeters = positionZMillimeters
    End Sub

    Public Sub New()
    End Sub

End Class
