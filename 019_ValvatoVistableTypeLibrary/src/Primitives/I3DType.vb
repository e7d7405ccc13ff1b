' Display settings for 3D-capable objects; the flags are nullable and may hold Nothing.
Namespace Primitives
    Public Interface I3DType
        Property Shadow() As Boolean?
        Property Transparent() As Boolean?
        Property Visible() As Boolean?
        Property zHeight() As Decimal
    End Interface
End Namespace
