Public Interface ICameraConfigurationService

    ''' <param name="value">in Zentimeter für Gesamtbildausschnittshöhe</param>
    Sub SetAspectRatio(value As Single)
    ''' <param name="value">Winkel in Grad</param>
    Sub SetApertureAngle(value As Single)
    ''' <param name="x">longitude der Bildmitte des Kamerabildausschnitts</param>
    ''' <param name="y">latitude der Bildmitte des Kamerabildausschnitts</param>
    Sub SetPosition(x As Double, y As Double, z As Double, angle As Double, pivotAngle As Double)
    ''' <summary>
    ''' Shorter overload without z and pivotAngle. Those are set with SetZ and SetPivotAngle.
    ''' </summary>
    Sub SetPosition(x As Double, y As Double, angle As Double)
    Sub SetZ(value As Double)
    Sub SetPivotAngle(value As Double)
End Interface
