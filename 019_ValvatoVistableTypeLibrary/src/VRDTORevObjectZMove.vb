''' <summary>
''' Serializable message giving an object's Guid and its new Z position in whole millimeters.
''' </summary>
<Serializable()>
Public Class VRDTORevObjectZMove
    Public Sub New(objectId As Guid, positionZMillimeters As Int32)
        Me.ObjectId = objectId
        Me.PositionZMillimeters = positionZMillimeters
    End Sub

    Public Sub New()

    End Sub
    Property ObjectId() As Guid
    Property PositionZMillimeters() As Int32
End Class
