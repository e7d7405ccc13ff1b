Namespace Primitives
    ''' <summary>
    ''' Interface for objects that use attributes
    ''' </summary>
    Public Interface IAttributeType
        ''' <summary>
        ''' Keyed by string, so two attributes with the same key cannot coexist.
        ''' </summary>
        Property Attributes As Dictionary(Of String, ILayoutObjectAttribute)

        Sub AttributesAdd(ByVal value As ILayoutObjectAttribute)
        Sub AttributesRemove(ByVal name As String)
    End Interface
End Namespace
