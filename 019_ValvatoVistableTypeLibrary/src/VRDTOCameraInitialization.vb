''' <summary>
''' Bundles the whole starting camera state of position, Z rotation, pitch and field of view.
''' Rotation and pitch are plain Singles here rather than optional, so the parameterless constructor
''' leaves them at zero.
''' </summary>
<Serializable>
Public Class VRDTOCameraInitialization

    Public Property PositionMillimeters As Position
    Public Property RotationZDegrees As Single
    Public Property PitchDegrees As Single
    Public Property FieldOfViewDegrees As Single

    Public Sub New(positionMillimeters As Position, rotationZDegrees As Single, pitchDegrees As Single, fieldOfViewDegrees As Single)
        Me.PositionMillimeters = positionMillimeters
        Me.RotationZDegrees = rotationZDegrees
        Me.PitchDegrees = pitchDegrees
        Me.FieldOfViewDegrees = fieldOfViewDegrees
    End Sub

    Public Sub New()

    End Sub
End Class
