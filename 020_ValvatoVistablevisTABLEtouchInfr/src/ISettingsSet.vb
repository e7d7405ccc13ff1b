''' <summary>
''' Project name, layout dimensions, grid spacing and notice as one set.
''' </summary>
Public Interface ISettingsSet
    Property ProjectName As String
    Property LayoutSizeX As Integer
    Property LayoutSizeY As Integer
    Property GridSpacing As Single
    Property Notice As String
End Interface
