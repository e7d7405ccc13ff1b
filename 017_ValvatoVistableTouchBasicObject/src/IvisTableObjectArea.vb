''' <summary>
''' Read-only view of an area: its size and whether it is visible.
''' </summary>
Public Interface IvisTableObjectArea

    ReadOnly Property Size() As Single

    ReadOnly Property Visible() As Boolean

End Interface
