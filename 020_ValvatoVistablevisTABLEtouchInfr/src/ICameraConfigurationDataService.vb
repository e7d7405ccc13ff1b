''' <summary>
''' Exchanges camera Z position, zoom and pitch: New methods pass live values, Persist methods store
''' them, and GetData and DefaultValues return a tuple of a nullable Single and two nullable
''' Integers that match those parameter types. Each Raise method is paired with the event of the
''' same name.
''' </summary>
Public Interface ICameraConfigurationDataService
    Sub Finish()

    Sub NewZPosition(value As Single)
    Sub NewZoom(value As Integer)
    Sub NewPitch(value As Integer)

    Sub PersistZPosition(value As Single)
    Sub PersistZoom(value As Integer)
    Sub PersistPitch(value As Integer)

    Function DefaultValues() As Tuple(Of Nullable(Of Single), Nullable(Of Integer), Nullable(Of Integer))
    Function GetData() As Tuple(Of Nullable(Of Single), Nullable(Of Integer), Nullable(Of Integer))

    Event PosZChanged(value As Double)
    Sub RaisePosZChangedEvent(value As Double)

    '' <summary>
    'Rotationswinkel in Grad
    'Wertebereich -90 bis +2 
    '' </summary>
    Event PitchChanged(valueDegrees As Double)
    Sub RaisePitchChangedEvent(valueDegrees As Double)
End Interface
