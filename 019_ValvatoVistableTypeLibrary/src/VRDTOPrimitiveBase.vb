''' <summary>
''' Tuples are immutable, so a colour change means assigning a whole new ColorArgb tuple.
''' </summary>
<Serializable>
Public Class VRDTOPrimitiveBase
    Inherits VRDTOObjectBase

    ''' <summary>
    ''' Color of the primitive in ARGB format.
    ''' </summary>
    Public Property ColorArgb() As Tuple(Of Byte, Byte, Byte, Byte)

    ''' <summary>
    ''' Has primitive shadow cast?
    ''' </summary>
    Public Property HasShadow() As Boolean
End Class
