Public Interface INetworkPropertiesDataService
    ''' <summary>
    ''' A tuple of a string and an integer. Colours elsewhere in this service are Integer too.
    ''' </summary>
    Function GetData() As Tuple(Of String, Integer)
    Sub ChangeColor(name As String, newColor As Integer)
    ''' <summary>
    ''' Networks are addressed by name, so later calls need the new name.
    ''' </summary>
    Sub ChangeName(oldName As String, newName As String)
    Sub DeleteNetworkNodesAndEdges(value As String)
    ''' <summary>
    ''' Prüfung, ob netz unidirectionale Kanten hat
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns>wenn vorhanden, die guid von unidirectinaler Kante (objekt, wenn konvertierung jemals nötig), sonst nothing</returns>
    ''' <remarks></remarks>
    Function HasUnidirectionalEdge(value As String) As Object
End Interface
