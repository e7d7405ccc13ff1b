' Holds one product line's effort figures: an overall bias with a flag telling whether it was set
' by hand, plus effort and cost biases keyed by network string.
Imports Valvato.Vistable.TypeLibrary

Namespace LayoutEvaluationDataService.DataStructures
  Public Interface IProductLineEfforts
    Property Name As String

    Property TotalEffortBias As Double
    Property TotalEffortBiasManuallySet As Boolean

    Property NetworkEffortBias As Dictionary(Of String, Double)
    Property NetworkCostBias As Dictionary(Of String, Double)

    Property Quantity As Double

    Property IntensityBaseUnit As IntensityBaseUnitEnum.IntensityBaseUnit

  End Interface

End Namespace
