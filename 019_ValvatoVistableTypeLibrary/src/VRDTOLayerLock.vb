''' <summary>
''' Pairs a layer name with the lock state to set on that layer.
''' </summary>
<Serializable>
Public Class VRDTOLayerLock

    Public Property LayerName As String
    Public Property IsLocked As Boolean

    Public Sub New(layerName As String,isLocked As Boolean)
        Me.LayerName = layerName
        Me.IsLocked = isLocked
    End Sub

    Public Sub New()
    End Sub

End Class
