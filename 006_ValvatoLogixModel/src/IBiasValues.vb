Imports System
Imports System.Collections.Generic

''' <summary>
''' Bias values for planning, applied either to one product line or to all of them. Each
''' transport-type bias exists twice: a Legacy dictionary keyed by String and one keyed by
''' TransportType. Code that converts between them has to fill the matching member.
''' </summary>
Public Interface IBiasValues

	''' <summary>
	''' The Name of the targeted ProductLine for legacy Stucture.
	''' </summary>
	'''<remarks>Used for legacy files and only useful once ProductLine model is consolidated.</remarks>
	Property ProductLineNameLegacy As String


	''' <summary>
	''' The Quantity of the targeted ProductLine for legacy Stucture.
	''' </summary>
	'''<remarks>Used for legacy files and only useful once ProductLine model is consolidated.</remarks>
	Property ProductLineQuantityLegacy As Double


	''' <summary>
	''' Specifies a general effort bias (percentage).
	''' </summary>
	Property TotalEffortBias As Double


	''' <summary>
	''' Specifies whether the bias value as been manually set.
	''' </summary>
	Property TotalEffortBiasManuallySet As Boolean


	''' <summary>
	''' Specifies cost and quantity bias for each transportation type (percentage).
	''' </summary>
	Property TransportTypeCostBiasLegacy As Dictionary(Of String, Double)


	''' <summary>
	''' Specifies cost and quantity bias for each transportation type (percentage).
	''' </summary>
	''' <remarks>TransportType is now a string and no longer an Enum.</remarks>
	Property TransportTypeCostBias As Dictionary(Of TransportType, Double)


	''' <summary>
	''' Specifies effort bias for each transportation type (percentage).
	''' </summary>
	Property TransportTypeEffortBiasLegacy As Dictionary(Of String, Double)


	''' <summary>
	''' Specifies effort bias for each transportation type (percentage).
	''' </summary>
	''' <remarks>TransportType is now a string and no longer an Enum.</remarks>
	Property TransportTypeEffortBias As Dictionary(Of TransportType, Double)


	''' <summary>
	''' Null if bias is for all ProductLines, otherwise ProductLine target
	''' </summary>
	Property ProductLine As ProductLine


	''' <summary>
	''' Specifiers if the Bias is applied for all ProductLines.
	''' </summary>
	Property IsForAllProductLines As Boolean


End Interface
