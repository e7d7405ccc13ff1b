''' <summary>
''' Wraps the ArrayMode enum: Grid is 0 and Offset is 1, by declaration order.
''' </summary>
Public Class ArrayModeEnum
    Public Enum ArrayMode
        Grid
        Offset
    End Enum
End Class
