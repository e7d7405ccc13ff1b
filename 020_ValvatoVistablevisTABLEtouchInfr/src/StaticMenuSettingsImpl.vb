''' <summary>
''' Holds undo and redo menu state, with an availability flag and queue-content text for each. It
''' also holds the selection and transform modes as strings and whether rotation is allowed.
''' </summary>
Public Class StaticMenuSettingsImpl
    Implements IStaticMenuSettings

    Public Property RedoPossible As Boolean Implements IStaticMenuSettings.RedoPossible
    ''' <summary>
    ''' String properties have no initializer, so they stay Nothing until set.
    ''' </summary>
    Public Property RedoQueueContent As String Implements IStaticMenuSettings.RedoQueueContent
    Public Property SelectionMode As String Implements IStaticMenuSettings.SelectionMode
    Public Property TransformMode As String Implements IStaticMenuSettings.TransformMode
    Public Property UndoPossible As Boolean Implements IStaticMenuSettings.UndoPossible
    Public Property UndoQueueContent As String Implements IStaticMenuSettings.UndoQueueContent
    Public Property IsRotationAllowed As Boolean Implements IStaticMenuSettings.IsRotationAllowed
End Class
