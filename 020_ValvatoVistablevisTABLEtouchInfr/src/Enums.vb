''' <summary>
''' Area categories numbered from 0 upward, so Unbestimmt is 7, Ignore 8 and Foreign 9.
''' </summary>
Public Module Enums
    Public Enum AreaTypesEnum
        Fertigung = 0
        Montage
        Transport
        Lager
        Verwaltung
        Nebenflaeche 'land
        Freiflaeche 'land
        Unbestimmt
        Ignore
        Foreign
    End Enum

End Module
