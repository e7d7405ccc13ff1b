' Contract for a network collection; Add accepts any INetwork, while the list exposes concrete
' Network objects.
Namespace Model.Materialflow.Networks
    Public Interface INetworkDataStructure
        Property Networks As List(Of Network)

        Sub Add(network As INetwork)
    End Interface
End Namespace
