Namespace Model
    Public Interface IHierarchyElement

#Region "MD"
        Property Children As IEnumerable(Of IHierarchyElement)

        Sub AddChild(value As IHierarchyElement)
        Sub DeleteChild(value As IHierarchyElement)
        ''' <summary>
        ''' Marks an element that ListOfLeafElements collects, whatever its depth.
        ''' </summary>
        Property IsPhysicalObject As Boolean

        ''' <summary>
        ''' List of all parents in hierarchy
        ''' </summary>
        ReadOnly Property ListOfParents As List(Of IHierarchyElement)
        ReadOnly Property ListOfLeafElements As List(Of IHierarchyElement)

        ''' <summary>
        ''' Leaf deduplication and DeleteChild match elements by this GUID.
        ''' </summary>
        Property GUID As String
        Property Caption As String


        ''' <summary>
        ''' Parent of this element
        ''' </summary>
        Property Parent As IHierarchyElement

        ''' <summary>
        ''' Rebuilds parent link recursively
        ''' </summary>
        ''' <remarks>
        ''' only self built hierarchy may be not fully consistent at the moment
        ''' </remarks>
        Sub RebuildParentLinks()

#End Region

    End Interface
End Namespace
