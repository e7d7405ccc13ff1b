Public Interface IHierarchyElement
    ReadOnly Property Caption() As String
    Property Parent() As IHierarchyElement
    ''' <summary>
    ''' ListOfParents is read-only, so change ancestry by setting Parent.
    ''' </summary>
    ReadOnly Property ListOfParents() As List(Of IHierarchyElement)


End Interface
