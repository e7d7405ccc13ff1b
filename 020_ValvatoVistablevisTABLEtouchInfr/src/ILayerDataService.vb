' Declares layer management: listing all, current or public layers, looking a layer up by name,
' showing, locking, renaming, adding and deleting layers, and hooks that run after a lock or
' visibility change.
Imports Valvato.Vistable.TypeLibrary

Public Interface ILayerDataService

    Sub Reset()

    Function GetAllLayers() As List(Of ILayer)
    Function GetData() As List(Of ILayer)
    Function GetPublicLayers() As List(Of ILayer)

    Function GetLayerByName(value As String, Optional createIfMissing As Boolean = False) As ILayer
    Function GetDeleteLayer() As ILayer

    Sub ShowLayers(layers As Dictionary(Of String, Boolean))
    Sub LockLayers(layers As Dictionary(Of String, Boolean))

    Sub RenameLayer(name As String, newName As String)
    Sub RenameLayer(layer As ILayer, newName As String)

    ''' <summary>
    ''' DisableUndo defaults to False in both AddLayer and DeleteLayer.
    ''' </summary>
    Function AddLayer(name As String, Optional DisableUndo As Boolean = False) As ILayer
    Sub DeleteLayer(name As String, Optional DisableUndo As Boolean = False)

    Sub AfterLockChanged(layer As ILayer)
    Sub AfterVisibilityChanged(layer As ILayer)
End Interface
