' Contract for storing a collection of networks into the VTL file at the given path, taking the
' same structure type that the network reader returns.
Imports Valvato.Vistable.LayoutLibrary.Model.Materialflow.Networks

Namespace DataProvider.Materialflow.Networks
    Public Interface INetworkDataWriter
        Sub Write(networks As INetworkDataStructure, vtlFile As String)
    End Interface
End Namespace
