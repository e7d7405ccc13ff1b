''' <summary>
''' Describes a rectangle by its four edges, with Width and Height exposed as read-only values.
''' </summary>
Public Interface IBoundingBoxResult
    Property Bottom() As Single
    Property Left() As Single
    Property Right() As Single
    Property Top() As Single
    ReadOnly Property Width() As Double
    ReadOnly Property Height() As Double

End Interface
