''' <summary>
''' Enumerates cases by how many geometries there are and whether they include Freiflaeche or
''' Unbestimmt, ending with a case for no special geometries.
''' </summary>
Public Enum DistinctionOfCaseType
    _0ZeroGeometries
    _1OneGeometry
    _2TwoGeometries_0_UnbestimmtAndFreiflaeche
    _2TwoGeometries_1_UnbestimmtAndNotFreiflaeche
    _2TwoGeometries_2_FreiflaecheAndNotUnbestimmt
    _2TwoGeometries_3_TwoOther
    _3ThreeGeometriesContainingFreiflaeche_0_AndUnbestimmt
    _3ThreeGeometriesContainingFreiflaeche_1_AndNotUnbestimmt
    _4FourGeometriesContainingFreiflaecheAndUnbestimmt
    _5NoSpecialGeometries
End Enum
