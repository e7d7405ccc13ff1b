''' <summary>
''' Returns an image path, chosen by the given full layout name.
''' </summary>
Public Interface IImageProperties

    ReadOnly Property ImagePath(layoutFullName As String) As String



End Interface
