Imports System.Collections.Generic

<Serializable()>
Public Class VRDTOInitialization
    Public Sub New(isDemo As Boolean, numberOfObjectsToLoad As Int32, layerSetup As List(Of ILayerConfiguration), vtlFullPath As String)

        Me.IsDemo = isDemo

        Me.NumberOfObjectsToLoad = numberOfObjectsToLoad
        ' LayerSetup holds interface instances, and their concrete types must themselves be
        ' serializable for this DTO to serialize.
        Me.LayerSetup = layerSetup
        Me.VtlFullPath = vtlFullPath
    End Sub

    ''' <summary>
    ''' A default instance has IsDemo False, zero objects to load, and no layer setup or path.
    ''' </summary>
    Public Sub New()

    End Sub
    Public Property IsDemo As Boolean

    ''' <summary>
    ''' The number of samples loaded on initialization
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property NumberOfObjectsToLoad As Int32

    ''' <summary>
    ''' The layer setup applying to visualization
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property LayerSetup As List(Of ILayerConfiguration)


    Public Property VtlFullPath As String
End Class
