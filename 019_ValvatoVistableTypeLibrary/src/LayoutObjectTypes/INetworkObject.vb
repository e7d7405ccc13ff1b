' Layout object that also carries the name of its network.
Namespace LayoutObjectTypes
    Public Interface INetworkObject
        Inherits ILayoutObject

#Region "Properties"

        Property NetworkName() As String

#End Region

    End Interface
End Namespace
