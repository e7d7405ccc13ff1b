' Integer X, Y and Z position of a layout object.
Namespace Primitives
    Public Interface IPositionType
        Property PosX() As Integer
        Property PosY() As Integer
        Property PosZ() As Integer
    End Interface
End Namespace
