Imports Valvato.Vistable.TypeLibrary.Primitives

Namespace LayoutObjectTypes
    ''' <summary>
    ''' Not an IPhysicalLayoutObject. Without INamedType, IAttributeType or IResourceType, an image
    ''' has no label, attributes or flow points.
    ''' </summary>
    Public Interface IImage
        Inherits ILayoutObject, IPositionType, IDimensionType, Valvato.Vistable.TypeLibrary.Primitives.I3DType, Valvato.Vistable.TypeLibrary.Primitives.IFileAssetType

#Region "Properties"

        ''' <summary>
        ''' Reference by GUID to the master object
        ''' </summary>
        ''' <value>Guid</value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property MasterId As System.Guid

        ''' <summary>
        ''' Id of the master whose folder holds the object's files.
        ''' </summary>
        ReadOnly Property RootMasterId As System.Guid


#End Region

    End Interface
End Namespace
