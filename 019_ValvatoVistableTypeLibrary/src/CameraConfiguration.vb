''' <summary>
''' Carries a camera pose as plain settable properties behind ICameraType; a new instance starts at
''' rotation 90 and pitch 0 at position (0, 0, 1840), and nothing limits later values.
''' </summary>
Public Class CameraConfiguration
    Implements Valvato.Vistable.TypeLibrary.Primitives.ICameraType

    Public Sub New()
        Rotation = 90.0R
        Pitch = 0.0R
        PosX = 0
        PosY = 0
        PosZ = 1840
    End Sub

    Public Property Rotation As Double Implements Primitives.ICameraType.Rotation

    Public Property Pitch As Double Implements Primitives.ICameraType.Pitch

    Public Property PosX As Integer Implements Primitives.ICameraType.PosX

    Public Property PosY As Integer Implements Primitives.ICameraType.PosY

    Public Property PosZ As Integer Implements Primitives.ICameraType.PosZ
End Class
