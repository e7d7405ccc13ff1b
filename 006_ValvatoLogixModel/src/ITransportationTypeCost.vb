Imports System

''' <summary>
''' The Has flags tell whether the matching investment cost is set, so a zero cost and a cost that
''' was never set can be told apart.
''' </summary>
Public Interface ITransportationTypeCost

	''' <summary>
	''' A variable cost representing the daily transport cost per kilometer.
	''' </summary>
	Property CostPerMeter As Double


	''' <summary>
	''' A fixed investment cost representing the capital base investment.
	''' </summary>
	Property FixedInvestmentCosts As Double


	''' <summary>
	''' A variable investment cost representing the capital investment per km of path. 
	''' </summary>
	Property VariableInvestmentCosts As Double


	''' <summary>
	''' Specifies whether <see cref="FixedInvestmentCosts"/> is set.
	''' </summary>
	Property HasFixedInvestmentCosts As Boolean


	''' <summary>
	''' Specifies whether <see cref="VariableInvestmentCosts"/> is set.
	''' </summary>
	Property HasVariableInvestmentCosts As Boolean

End Interface
