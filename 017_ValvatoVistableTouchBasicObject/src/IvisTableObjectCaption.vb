''' <summary>
''' Read-only view of a caption, reporting only whether it is visible.
''' </summary>
Public Interface IvisTableObjectCaption

    ReadOnly Property Visible() As Boolean

End Interface
