' A saved view: its name, per-layer settings, viewport rectangle, camera setup and preview image
' bytes.
Imports Valvato.Vistable.TypeLibrary.Primitives

Public Interface IView
    Property Name() As String
    Property Layers() As List(Of ILayerConfiguration)

    Property Viewport() As IBoundingBoxResult

    Property CameraConfiguration() As ICameraType

    Property PreviewImage() As Byte()

End Interface
