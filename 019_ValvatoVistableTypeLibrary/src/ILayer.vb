''' <summary>
''' Provides base properties for a single layer.
''' </summary>
Public Interface ILayer
    ''' <summary>
    ''' Takes name of the layer
    ''' </summary>
    ''' <remarks></remarks>
    Property Name() As String
    ''' <summary>
    ''' Translates the name of the layer (Locklayer or Vislayer and shows
    ''' this name to the user in his language
    ''' </summary>
    ''' <remarks></remarks>
    ReadOnly Property NameUI() As String
    ''' <summary>
    ''' Takes type of the layer, true means visible.
    ''' </summary>
    ''' <remarks></remarks>
    Property IsVisible() As Boolean
    ''' <summary>
    ''' This takes the state of being locked, true means locked
    ''' </summary>
    ''' <remarks></remarks>
    Property IsLocked() As Boolean

    ''' <summary>
    ''' This parameter controls if the shape in visio shall be locked / not locked due to the state feedback from the engine
    ''' </summary>
    ''' <remarks></remarks>
    Property IsLockStateDirty() As Boolean

    ''' <summary>
    ''' This parameter controls if the shape in visio shall be visible / not visible due to the state feedback from the engine
    ''' </summary>
    ''' <remarks></remarks>
    Property IsVisibleStateDirty() As Boolean

    ''' <summary>
    ''' Controls if the visibility state of a layer is changable (for locklayer it is always true, for vislayer it is false)
    ''' </summary>
    ''' <remarks></remarks>
    Property IsVisibleStateChangable() As Boolean
    ''' <summary>
    ''' Controls if the lock state of a layer is changable (for locklayer it is always false, for vislayer it is true)
    ''' </summary>
    ''' <remarks></remarks>
    Property IsLockStateChangable() As Boolean
    ''' <summary>
    ''' Controls if a layer can be deleted (either false, e.g for locklayer and vislayer)
    ''' </summary>
    ''' <remarks></remarks>
    Property IsDeletable() As Boolean
    ''' <summary>
    ''' Controls if a layer can be renamed (either false, e.g for locklayer and vislayer)
    ''' </summary>
    ''' <remarks></remarks>
    Property IsRenamable() As Boolean
    ''' <summary>
    ''' Color for shapes in 3d environment in addition to also setting the color on visio shapes.
    ''' </summary>
    ''' <remarks></remarks>
    Property Color() As String       'WPF Color

End Interface
