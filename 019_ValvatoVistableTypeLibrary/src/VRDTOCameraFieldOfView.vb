''' <summary>
''' Carries a single camera field-of-view angle in degrees.
''' </summary>
<Serializable>
Public Class VRDTOCameraFieldOfView

    Public Property FieldOfViewDegrees As Single

    Public Sub New(fieldOfViewDegrees As Single)
        Me.FieldOfViewDegrees = fieldOfViewDegrees
    End Sub

    Public Sub New()
    End Sub

End Class
