''' <summary>
''' Wraps CadViewMode: Picture is 0, Cad is 1 and All is 2; reordering the members changes these
''' numbers.
''' </summary>
Public Class CadViewModeEnum
    Public Enum CadViewMode
        Picture
        Cad
        All
    End Enum
End Class
