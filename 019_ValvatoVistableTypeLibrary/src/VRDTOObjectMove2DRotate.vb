' Moves the object with this Guid to a 2D position and sets its rotation around Z.
Imports System.Drawing

<Serializable>
Public Class VRDTOObjectMove2DRotate

    Public Property ObjectId As Guid
    ''' <summary>
    ''' System.Drawing.Point holds integer X and Y, so this position is in whole millimetres and has
    ''' no Z.
    ''' </summary>
    Public Property PositionMillimeters As Point
    Public Property RotationZDegrees As Single

    Public Sub New(objectId As Guid, positionMillimeters As Point, rotationZDegrees As Single)
        Me.ObjectId = objectId
        Me.PositionMillimeters = positionMillimeters
        Me.RotationZDegrees = rotationZDegrees
    End Sub

    Public Sub New()
    End Sub

End Class
