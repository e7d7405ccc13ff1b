Namespace LayoutObjectTypes
    ''' <summary>
    ''' The layout objects of a layout.
    ''' </summary>
    Public Interface ILayoutObjectCollection
        Inherits ICollection(Of ILayoutObject)
    End Interface
End Namespace
