' Declares a flow statistics source. It returns per-product-line statistics and signals changes
' through DataChanged. It also records whether data was reset and which kind of flow change
' happened last.
Namespace Services.MaterialFlow

    Public Interface IFlowStatisticsService
        Event DataChanged As EventHandler
        Sub RaiseDataChangedEvent()
        Function GetData() As List(Of IFlowStatisticOfProductLine)
        ReadOnly Property ForceUpdateOfStatistics As Boolean
        Sub Reset()
        Property DataHasBeenReset As Boolean
        Property FlowDataChanged As FlowDataChangedModes
        Property NetworkSingleDistance As Dictionary(Of String, Double)

        ''' <summary>
        ''' Plain sequential values, not flags, so FlowDataChanged holds one mode at a time; None is
        ''' 0, the default of an unset field.
        ''' </summary>
        Enum FlowDataChangedModes
            None = 0
            Unknown = 1
            RessourceAdded = 2
            RessourceDeleted = 3
            FlowAdded = 4
            FlowDeleted = 5
            ProductFamilyAdded = 6
            ProductFamiliyRemoved = 7
        End Enum
    End Interface

End Namespace
