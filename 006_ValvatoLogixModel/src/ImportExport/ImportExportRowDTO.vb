' Holds one import/export row as settable properties with no logic, linking a source and sink
' operation to item, carrier, quantity and transport data.
Namespace ImportExport
	Public Class ImportExportRowDTO
		Public Property Source As String
		Public Property SourceOpName As String
		Public Property Sink As String
		Public Property SinkOpName As String
		Public Property ProductLine As String
		Public Property ConveyedItemName As String
		Public Property LoadCarrierName As String
		''' <summary>
		''' Numeric fields start at 0 and unset text fields at Nothing, and nothing here validates
		''' either.
		''' </summary>
		Public Property ItemsPerContainer As Double
		Public Property ContainersPerTransport As Double
		Public Property QtyPerProduct As Double
		Public Property ManualTransportQuantity As Double
		Public Property TransportationType As String
	End Class
End Namespace
