Public Interface INetworkSelectorDataService

    ''' <summary>
    ''' A flag, a name, and pairs of name and Integer colour, as taken by ChangeNetwork.
    ''' </summary>
    Function GetData() As Tuple(Of Boolean, String, List(Of Tuple(Of String, Integer)))
    Sub ChangeNetwork(name As String, color As Integer)
    ''' <summary>
    ''' Adding nodes can be paused, cancelled or finished through the methods that follow.
    ''' </summary>
    Sub StartAddingNodes()
    Sub Cancel()
    Sub PauseAddingNodes()
    Sub Finish()

    Function LogixNetworks() As List(Of String)

    Function NonRestrictableToPathwaysNetworks() As List(Of String)
    ''' <summary>
    ''' "Direkte Verbindungen" analog zu Brandaktivenliste (plASM/vvADM), wobei deren Kanten bearbeitet werden können und hinzugefügt werden 
    ''' </summary>
    ''' <returns>liste der links</returns>
    Function LegacyDirectNetworks() As List(Of String)

    Sub SelectAllNodes(networkname As String)
    Sub ReverseAllEdges(networkname As String)

End Interface
