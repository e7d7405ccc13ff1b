''' <summary>
''' Object identified by a GUID string, with a flag telling whether it is a group.
''' </summary>
Public Interface IHierarchicalObjectWithGuid
    Property GUID As String
    ReadOnly Property IsAGroup As Boolean
End Interface
