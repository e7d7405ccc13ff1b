''' <summary>
''' Benötigte Eigenschaften, die dynamisch auf das Shape-Kontextmenü wirken
''' </summary>
Public Interface IStaticMenuSettings

    ''' <summary>
    ''' Dynamische Verfügbarkeiten für Redo-Korb
    ''' </summary>
    ''' 
    Property RedoPossible() As Boolean

    ''' <summary>
    ''' Dynamische Verfügbarkeiten für Undo-Korb
    ''' </summary>
    ''' 
    Property UndoPossible() As Boolean
    ''' <summary>
    ''' Contents are plain strings, set separately from RedoPossible.
    ''' </summary>
    Property RedoQueueContent() As String

    ''' <summary>
    ''' Contents are plain strings, set separately from UndoPossible. TransformMode and
    ''' SelectionMode are strings too.
    ''' </summary>
    Property UndoQueueContent() As String
    ''' <summary>
    ''' Transformationsmodus (Aus, scalieren, rotieren)
    ''' </summary>
    Property TransformMode() As String

    ''' <summary>
    ''' Selektionsmodus (Normal, Kopieren, Zoom)
    ''' </summary>
    Property SelectionMode() As String

    ''' <summary>
    ''' Kennzeichen, ob das Rotieren von Objekten via Visio-Transform rotation erlaubt ist
    ''' </summary>
    Property IsRotationAllowed() As Boolean
End Interface
