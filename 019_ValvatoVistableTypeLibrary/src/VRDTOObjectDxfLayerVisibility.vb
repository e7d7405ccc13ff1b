''' <summary>
''' Sets the visibility of one labelled layer within a single object. The target is addressed by
''' object Guid plus layer label, unlike the layer messages that carry only a layer name.
''' </summary>
<Serializable>
Public Class VRDTOObjectDxfLayerVisibility

    Public Property ObjectId as Guid
    Public Property LayerLabel As String
    Public Property IsVisible As Boolean

    Public Sub New(objectId as Guid,layerLabel as String, isVisible as Boolean)
        Me.ObjectId = objectId
        Me.LayerLabel = layerLabel
        Me.IsVisible = isVisible
    End Sub

    Public Sub New()
    End Sub

End Class
