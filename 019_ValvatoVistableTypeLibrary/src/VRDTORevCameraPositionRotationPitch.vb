''' <summary>
''' Serializable message carrying a camera position in millimeters, its rotation about Z and its
''' pitch, both in degrees; the empty constructor leaves all three at their defaults.
''' </summary>
<Serializable()>
Public Class VRDTORevCameraPositionRotationPitch
    Public Sub New(positionMillimeters As Position, rotationZDegrees As Single, pitchDegrees As Single)
        Me.PositionMillimeters = positionMillimeters
        Me.RotationZDegrees = rotationZDegrees
        Me.PitchDegrees = pitchDegrees
    End Sub

    Public Sub New()

    End Sub
    Property PositionMillimeters As Position
    Property RotationZDegrees As Single
    Property PitchDegrees As Single
End Class
