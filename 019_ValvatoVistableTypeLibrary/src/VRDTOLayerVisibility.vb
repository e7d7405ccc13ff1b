''' <summary>
''' Pairs a layer name with the visibility state to apply to that layer.
''' </summary>
<Serializable>
Public Class VRDTOLayerVisibility

    Public Property LayerName As String
    Public Property IsVisible As Boolean

    Public Sub New(layerName As String, isVisible As Boolean)
        Me.LayerName = layerName
        Me.IsVisible = isVisible
    End Sub

    Public Sub New()
    End Sub

End Class
