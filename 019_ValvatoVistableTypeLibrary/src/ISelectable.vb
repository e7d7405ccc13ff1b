''' <summary>
''' Marks an item whose selected state can be read and set.
''' </summary>
Public Interface ISelectable
    Property IsSelected() As Boolean
End Interface
