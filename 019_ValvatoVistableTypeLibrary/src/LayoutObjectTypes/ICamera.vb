Imports Valvato.Vistable.TypeLibrary.Primitives

Namespace LayoutObjectTypes
    ''' <summary>
    ''' A camera placed in the layout. Rotation and Pitch come from ICameraType.
    ''' </summary>
    Public Interface ICamera
        Inherits ILayoutObject, ICameraType
    End Interface
End Namespace
