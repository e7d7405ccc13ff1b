''' <summary>
''' A node in a parent-child tree, with a caption, a Guid, a list of children and a read-only list
''' of parents.
''' </summary>
Public Interface IHierarchyElement
    ReadOnly Property Caption() As String
    Property Parent() As IHierarchyElement
    ReadOnly Property ListOfParents() As List(Of IHierarchyElement)

    Property Children() As List(Of IHierarchyElement)

    ReadOnly Property Guid() As System.Guid


End Interface
