''' <summary>
''' Serializable message naming an object by Guid and whether it should be drawn transparent.
''' </summary>
<Serializable()>
Public Class VRDTOObjectTransparency
    Public Sub New(objectId As Guid, isTransparent As Boolean)
        Me.ObjectId = objectId
        Me.IsTransparent = isTransparent
    End Sub

    Public Sub New()

    End Sub

    Property ObjectId() As Guid
    Property IsTransparent() As Boolean
End Class
