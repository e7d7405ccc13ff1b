''' <summary>
''' Sets the size of the object with this Guid as width, length and height in millimetres.
''' </summary>
<Serializable>
Public Class VRDTOObjectScale

    Public Property ObjectId As Guid
    Public Property SizeMillimeters As Cartesian3Dimension

    Public Sub New(objectId As Guid, sizeMillimeters As Cartesian3Dimension)
        Me.ObjectId = objectId
        Me.SizeMillimeters = sizeMillimeters
    End Sub

    Public Sub New()
    End Sub

End Class
