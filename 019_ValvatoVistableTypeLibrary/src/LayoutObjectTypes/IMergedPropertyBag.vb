' Combined view over several layout objects: position, naming, 3D and resource properties, with
' the objects it covers, their type, layer, width and length.
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes
Imports Valvato.Vistable.TypeLibrary.Primitives

Namespace LayoutObjectTypes
    Public Interface IMergedPropertyBag
        Inherits IPositionType, INamedType, I3DType, IResourceType
        ReadOnly Property LayoutObjects() As List(Of ILayoutObject)
        ReadOnly Property Type() As String
        Property Layer As ILayer
        ReadOnly Property Width() As Integer
        ReadOnly Property Length() As Integer
    End Interface
End Namespace
