''' <summary>
''' Carries a single camera pitch angle in degrees.
''' </summary>
<Serializable>
Public Class VRDTOCameraPitch

    Public Property PitchDegrees As Single

    Public Sub New(pitchDegrees As Single)
        Me.PitchDegrees = pitchDegrees
    End Sub

    Public Sub New()
    End Sub

End Class
