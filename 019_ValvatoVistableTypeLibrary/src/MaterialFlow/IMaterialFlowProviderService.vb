' Holds the list of all flows and can reset it.
Namespace MaterialFlow
    Public Interface IMaterialFlowProviderService

        Property AllFlows As List(Of IVisTableFlow)

        Sub Reset()
    End Interface
End Namespace
