Namespace Primitives
    ''' <summary>
    ''' Interface for all layout object attributes
    ''' </summary>
    Public Interface ILayoutObjectAttribute
        Inherits ICloneable

        Property Name() As String
        ''' <summary>
        ''' Value and Unit are strings, so numeric values are stored as text and callers must parse
        ''' them.
        ''' </summary>
        Property Value() As String
        Property Unit() As String
    End Interface
End Namespace
