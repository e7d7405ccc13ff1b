''' <summary>
''' Material-flow display settings. GetData returns an IFlowSettingsSet, and separate setters change
''' transparency, maximum width, visibility, network visibility and the use of transportation
''' networks. The layout file name and the working directory are exposed, and Logix can be started
''' and its data loaded. IFlowSettingsSet holds the same display values as one set.
''' </summary>
Public Interface IFlowSettingsDataService

    Function GetData() As IFlowSettingsSet

    Sub SetTransparency(value As Integer)
    Sub SetMaxWidth(value As Single)
    Sub SetIsVisible(value As Boolean)

    <Obsolete("Funktionalität abgeschafft - Aufrufe führen keine Funktion mehr aus. Aufrufe sollten daher nicht mehr verwendet werden. ")>
    Sub SetShowCallout(value As Boolean)
    Sub SetNetworkIsVisible(value As Boolean)
    Sub SetUseTransportationNetworks(value As Boolean)

    Function GetLayoutFileName() As String
    Function GetLastWorkingDirectory() As String
    Sub SetLastWorkingDirectory(value As String)

    Sub StartLogix()
    Sub LoadDataFromLogix()
End Interface

Public Interface IFlowSettingsSet
    Property IsVisible As Boolean
    Property Transparency As Integer
    Property ShowCallout As Boolean
    Property MaxWidth As Single
    Property UseTansportationNetworks As Boolean
    Property IsNetworkVisible As Boolean
End Interface
