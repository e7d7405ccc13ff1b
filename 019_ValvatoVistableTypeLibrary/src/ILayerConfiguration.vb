''' <summary>
''' The name, lock flag and visibility flag stored for one layer.
''' </summary>
Public Interface ILayerConfiguration
    Property Name() As String
    Property IsLocked() As Boolean
    Property IsVisible() As Boolean
End Interface
