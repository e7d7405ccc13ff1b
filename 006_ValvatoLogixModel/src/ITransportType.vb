Imports System

''' <summary>
''' Identifier is the unique key and HumanReadableIdentifier is the display text. Replace takes its
''' argument ByRef, so an implementation may reassign the caller's variable.
''' </summary>
Public Interface ITransportType

	''' <summary>
	''' Unique Identifier for the TransportType.
	''' </summary>
	Property Identifier As String


	'''<summary>
	''' Cost information for the TransportType.
	'''</summary>
	Property Costs As TransportationTypeCost


	''' <summary>
	''' UI identifier for the TransportType.
	''' </summary>
	Property HumanReadableIdentifier As String


	''' <summary>
	''' Specifies if the transportType is a One Way Type
	''' </summary>
	Property IsOneWay As [Boolean]


	''' <summary>
	''' Specifies if the transport type is restricted to Pathways.
	''' </summary>
	Property CanBeRestrictedToPathways As [Boolean]


	''' <summary>
	''' Specifies if the TransportType is system internal. 
	''' </summary>
	''' <remarks>The system internal transport type can not be deleted.</remarks>
	ReadOnly Property IsSystemInternalTransportType As Boolean


	''' <summary>
	''' Replaces the complete transport type.
	''' </summary>
	''' <param name="newTransportType">The new transport type.</param>
	Sub Replace(ByRef newTransportType As ITransportType)


	''' <summary>
	''' <c>True</c>, if transport type has no cost; otherwise <c>False</c>.
	''' </summary>
	ReadOnly Property HasNoCosts As Boolean
End Interface
