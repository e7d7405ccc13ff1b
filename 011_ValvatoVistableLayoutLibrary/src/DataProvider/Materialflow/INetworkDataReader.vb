' Contract for reading the whole collection of networks from the VTL file at the given path.
Imports Valvato.Vistable.LayoutLibrary.Model.Materialflow.Networks
Namespace DataProvider.Materialflow

    Public Interface INetworkDataReader

        Function ReadFromVTL(file As String) As INetworkDataStructure

    End Interface
End Namespace
