' Contract for a material-flow network identified by name and carrying an RGB colour.
Namespace Model.Materialflow.Networks
    Public Interface INetwork
        Property Name As String
        Property Color As ColorRGB
    End Interface

End Namespace
