Imports Valvato.Vistable.TypeLibrary.Primitives

Namespace LayoutObjectTypes
    Public Interface IEdge
        Inherits INetworkObject

#Region "Properties"

        ''' <summary>
        ''' Direction, not the order of Source and Sink, decides flow direction, so reversing flow
        ''' needs no swap of ends.
        ''' </summary>
        Property Source() As INode
        Property Sink() As INode
        ''' <summary>
        ''' Richtung des Materialflusses (Source -> Sink, Source <- Sink oder Source <-> Sink)
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property Direction() As EdgeDirections

        ''' <summary>
        ''' Guid of the Source node.
        ''' </summary>
        ReadOnly Property SourceGuid() As Guid
        ''' <summary>
        ''' Guid of the Sink node.
        ''' </summary>
        ReadOnly Property TargetGuid() As Guid

#End Region

    End Interface


End Namespace
