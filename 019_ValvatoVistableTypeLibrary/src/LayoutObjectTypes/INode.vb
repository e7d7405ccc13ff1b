Namespace LayoutObjectTypes
    ''' <summary>
    ''' A node of a transport network. Edges (IEdge) run between two nodes. Layer and NetworkName
    ''' come from INetworkObject.
    ''' </summary>
    Public Interface INode
        Inherits INetworkObject
    End Interface
End Namespace
