<Serializable()>
Public Class VRDTOObjectZMove
    ''' <summary>
    ''' Moves one object along Z only, since X and Y are not part of this message. The position is
    ''' in whole millimeters.
    ''' </summary>
    Public Sub New(objectId As Guid, positionZMillimeters As Int32)
        Me.ObjectId = objectId
        Me.PositionZMillimeters = positionZMillimeters
    End Sub

    Public Sub New()

    End Sub
    ''' <summary>
    ''' Gets or sets the object id
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property ObjectId() As Guid

    ''' <summary>
    ''' Gets or sets the z-coordinate
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property PositionZMillimeters() As Int32

End Class
