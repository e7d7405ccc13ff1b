''' <summary>
''' Exposes a single read-write rotation value for a camera.
''' </summary>
Public Interface ICameraProxy
    Property Rotation() As Double
End Interface
