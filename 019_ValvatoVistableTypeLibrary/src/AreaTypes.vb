''' <summary>
''' Names the area categories as string constants whose values are the labels themselves, with
''' AreaTypeUnknown and AreaTypeIgnore as the two catch-all entries, so comparisons against them are
''' exact and case-sensitive.
''' </summary>
Public NotInheritable Class AreaTypes
    Public Const AreaTypeUnknown As String = "Unbestimmt"
    Public Const AreaTypeFreiflaeche As String = "Freifläche"
    Public Const AreaTypeFertigung As String = "Fertigung"
    Public Const AreaTypeMontage As String = "Montage"
    Public Const AreaTypeTransport As String = "Transport"
    Public Const AreaTypeLager As String = "Lager"
    Public Const AreaTypeVerwaltung As String = "Verwaltung"
    Public Const AreaTypeNebenflaeche As String = "Nebenfläche"
    Public Const AreaTypeIgnore As String = "N/A"
End Class
