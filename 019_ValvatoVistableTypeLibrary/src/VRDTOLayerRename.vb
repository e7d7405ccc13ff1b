''' <summary>
''' Carries a layer's current name together with the new name it should take.
''' </summary>
<Serializable>
Public Class VRDTOLayerRename

    Public Property LayerName As String
    Public Property NewLayerName As String

    Public Sub New(layerName As String, newLayerName As String)
        Me.LayerName = layerName
        Me.NewLayerName = newLayerName
    End Sub

    Public Sub New()
    End Sub

End Class
