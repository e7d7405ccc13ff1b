''' <summary>
''' Benötigte Eigenschaften die dynamisch auf das Systemmenü wirken
''' </summary>
Public Interface ISystemMenuSettings

    Property SnapActive As Boolean
    Property GridActive As Boolean 

    Property CaptionActive As Boolean

    ''' <summary>
    ''' Availability flags, kept apart from the Active flags above.
    ''' </summary>
    Property MaterialFlowsAvailable() As Boolean
    Property NetLoadPossible As Boolean

    ''' <summary>
    ''' Cameras verfügbar für Kamerafahrt
    ''' </summary>
    Property CamerasAvailable As Boolean

    ''' <summary>
    ''' Mehre Ebenen vorhanden
    ''' </summary>
    Property HasManyLevels As Boolean

    ''' <summary>
    ''' Viewports im Layout-Page vorhanden
    ''' </summary>
    Property ViewPortsAvailable As Boolean

    '''<summary>
    '''Merker für Markup-Mode
    '''</summary>
    '''
    Property MarkupModeEnabled As Boolean


    ''' <summary>
    ''' Separate flags, so Logix can be available without being enabled.
    ''' </summary>
    Property IsLogixEnabled As Boolean
    Property IsLogixAvailable As Boolean


    ''' <summary>
    ''' Two independent flags. Nothing in this type stops both from being True.
    ''' </summary>
    Property IsRemotePlanningServer As Boolean
    Property IsRemotePlanningClient As Boolean


    Property ZoomWindowActive As Boolean

    ''' <summary>
    ''' Kennzeichen, ob das Layout leer ist (keine Layoutobjekte enthalten)
    ''' </summary>
    Property IsLayoutEmpty As Boolean

End Interface
