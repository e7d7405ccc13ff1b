''' <summary>
''' Moves the object with this Guid onto the layer given by name.
''' </summary>
<Serializable>
Public Class VRDTOObjectTransferToLayer

    Public Property ObjectId As Guid
    Public Property LayerName As String

    Public Sub New(objectId As Guid, layerName As String)
        Me.ObjectId = objectId
        Me.LayerName = layerName
    End Sub

    Public Sub New()
    End Sub

End Class
