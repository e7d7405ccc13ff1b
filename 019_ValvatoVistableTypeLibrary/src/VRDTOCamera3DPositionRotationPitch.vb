''' <summary>
''' Carries a camera placement update: a position in millimetres, plus a Z rotation and a pitch that
''' may each be left unset, and an Interactive flag.
''' </summary>
<Serializable>
Public Class VRDTOCamera3DPositionRotationPitch

    Public Property PositionMillimeters as Position = Nothing
    Public Property RotationZDegrees as Nullable(Of Single)
    Public Property PitchDegrees as Nullable(Of Single)
    Public Property Interactive As Boolean = False

    ''' <summary>
    ''' Sets only the position, leaving rotation and pitch Nothing and Interactive False.
    ''' </summary>
    Public Sub New(position As Position)
    PositionMillimeters = position
    End Sub

    Public Sub New(positionMillimeters as Position, rotationZDegrees as Nullable(Of Single), 
        pitchDegrees as Nullable(Of Single), interactive as Boolean)
        Me.PositionMillimeters = positionMillimeters
        Me.RotationZDegrees = rotationZDegrees
        Me.PitchDegrees = pitchDegrees
        Me.Interactive = interactive
    End Sub

    Public Sub New()
    End Sub

End Class
