' One flow record: string id, Quelle and Senke by name and by id, network name, integer color,
' Intensitaet, Laenge and product line names.
Namespace MaterialFlow
    Public Interface IVisTableFlow
        Property Id As String
        Property Quelle As String
        Property Senke As String
        Property IdQuelle As String
        Property IdSenke As String
        Property NetzName As String
        Property Color As Integer
        Property Intensitaet As Single
        Property Laenge As Single
        Property ProductLineNames As List(Of String)

    End Interface
End Namespace
