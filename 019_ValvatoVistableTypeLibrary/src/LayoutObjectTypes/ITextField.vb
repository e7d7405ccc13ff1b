' Layout object that shows text and has position, size, label and 3D display settings like other
' layout objects.
Namespace LayoutObjectTypes
    Public Interface ITextField
        Inherits ILayoutObject, Valvato.Vistable.TypeLibrary.Primitives.IPositionType, Valvato.Vistable.TypeLibrary.Primitives.IDimensionType, Valvato.Vistable.TypeLibrary.Primitives.INamedType, Valvato.Vistable.TypeLibrary.Primitives.I3DType

#Region "Properties"

        Property Text() As String

#End Region

    End Interface
End Namespace
