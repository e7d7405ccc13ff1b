''' <summary>
''' Holds flow display settings: visibility flags for flows and their network, a callout switch, an
''' integer transparency, a single-precision maximum width and a transport-network switch.
''' </summary>
Public Class FlowSettingsSetImpl
    Implements IFlowSettingsSet

    Public Property IsNetworkVisible As Boolean Implements IFlowSettingsSet.IsNetworkVisible
    Public Property IsVisible As Boolean Implements IFlowSettingsSet.IsVisible
    Public Property MaxWidth As Single Implements IFlowSettingsSet.MaxWidth
    Public Property ShowCallout As Boolean Implements IFlowSettingsSet.ShowCallout
    Public Property Transparency As Integer Implements IFlowSettingsSet.Transparency
    Public Property UseTansportationNetworks As Boolean Implements IFlowSettingsSet.UseTansportationNetworks
End Class
