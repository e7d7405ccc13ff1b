Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes
Imports Valvato.Vistable.TypeLibrary.Primitives

Namespace Models
    ''' <summary>
    ''' A master is itself an ILayoutObject with its own Guid. Placed objects refer to it through
    ''' their MasterId.
    ''' </summary>
    Public Interface IMaster
        Inherits ILayoutObject, INamedType, IDimensionType, I3DType, IAttributeType, IFileAssetType, IResourceType
        Property BasePath As String
        ''' <summary>
        ''' ImportRotation is a separate value from the Angle inherited through IDimensionType.
        ''' </summary>
        Property ImportRotation As RotationValue

        ''' <summary>
        ''' Die ModellId setzt sich aus INSERT_DATE + TEXT1 zusammen. Das sind beides TEXT-Felder. Nur benötigt für die Kommunikation mit der strukturierten DB, nicht serialisieren.
        ''' </summary>
        ''' <value>Masterdatensatznummer der strukturierten DB</value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property ModelsId As Integer
        Property Tags As List(Of String)

        ' Statisch bei 20 mm, veraltet
        Property OffsetPosZ As Integer
        Sub Serialize()
        Sub Serialize(path As String)
    End Interface
End Namespace
