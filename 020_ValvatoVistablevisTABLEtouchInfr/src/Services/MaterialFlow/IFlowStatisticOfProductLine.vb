' Read-only statistics for one product line. They combine overall totals of effort, cost and
' length with the quantity, a display brush, and the intensity base unit those figures refer to.
Imports Valvato.Vistable.TypeLibrary

Namespace Services.MaterialFlow

    Public Interface IFlowStatisticOfProductLine
        ReadOnly Property Name As String
        ''' <summary>
        ''' The per-network figures are parameterized properties that take a network string, so each
        ''' value is looked up per network rather than returned as a collection.
        ''' </summary>
        ReadOnly Property EffortOfNetwork(ByVal network As String) As Double
        ReadOnly Property CostOfNetwork(ByVal network As String) As Double
        ReadOnly Property LengthOfNetwork(network As String) As Double
        ReadOnly Property TotalEffort As Double
        ReadOnly Property TotalCost As Double
        ReadOnly Property TotalLength As Double
        ReadOnly Property Networks As List(Of String)
        ReadOnly Property Quantity As Double
        Property TimeSpan As String

        ReadOnly Property Color As System.Windows.Media.SolidColorBrush

        ''' <summary>
        ''' Cost of investment depending on effort of network
        ''' </summary>
        ''' <returns></returns>
        ReadOnly Property FixedInvestCostOfNetwork(ByVal network As String) As Double

        ReadOnly Property IntensityBaseUnit As IntensityBaseUnitEnum.IntensityBaseUnit
    End Interface

End Namespace
