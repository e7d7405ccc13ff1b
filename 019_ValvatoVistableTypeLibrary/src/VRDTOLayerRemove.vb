''' <summary>
''' Names a layer that should be removed.
''' </summary>
<Serializable>
Public Class VRDTOLayerRemove

    Public Property LayerName As String

    Public Sub New(layerName As String)
        Me.LayerName = layerName
    End Sub

    Public Sub New()
    End Sub

End Class
