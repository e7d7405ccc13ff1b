Namespace LayoutObjectTypes
    ''' <summary>
    ''' Combines every primitive interface: position, size, label, 3D, attributes, files and flow
    ''' settings in one type. IImage and IDxfObject take only part of this set, so they are not
    ''' physical objects and lack labels, attributes and flow settings.
    ''' </summary>
    Public Interface IPhysicalLayoutObject
        Inherits ILayoutObject, Valvato.Vistable.TypeLibrary.Primitives.IPositionType, Valvato.Vistable.TypeLibrary.Primitives.IDimensionType, Valvato.Vistable.TypeLibrary.Primitives.INamedType, Valvato.Vistable.TypeLibrary.Primitives.I3DType, Valvato.Vistable.TypeLibrary.Primitives.IAttributeType, Valvato.Vistable.TypeLibrary.Primitives.IFileAssetType, Valvato.Vistable.TypeLibrary.Primitives.IResourceType

#Region "Properties"

        ''' <summary>
        ''' Referenz 端ber GUID auf das Masterobjekt
        ''' </summary>
        ''' <value>Guid</value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property MasterId As System.Guid

        ''' <summary>
        ''' Determines if the object is a flow member, depending on the object's master's ProFlowObject value
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks>Requires a provided IMaterialFlowProviderService instance at the Proxy  but not a Listener to monitor changes! Possibly expensive with a lot of objects,
        ''' do not use unless necessary</remarks>
        ReadOnly Property IsFlowMember As Boolean

#End Region

    End Interface
End Namespace
