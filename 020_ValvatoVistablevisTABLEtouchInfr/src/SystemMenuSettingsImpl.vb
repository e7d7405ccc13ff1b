''' <summary>
''' Holds system menu flags: grid, snap, caption, zoom window and markup modes. It also holds the
''' availability of Logix, material flows, viewports and network loading, and the remote planning
''' roles. Every flag starts False.
''' </summary>
Public Class SystemMenuSettingsImpl
    Implements ISystemMenuSettings

    ''' <summary>
    ''' Marked obsolete but kept because the interface still declares it; removing it means changing
    ''' the interface too.
    ''' </summary>
    <Obsolete>
    Public Property CamerasAvailable As Boolean Implements ISystemMenuSettings.CamerasAvailable
    Public Property CaptionActive As Boolean Implements ISystemMenuSettings.CaptionActive
    Public Property GridActive As Boolean Implements ISystemMenuSettings.GridActive
    Public Property HasManyLevels As Boolean Implements ISystemMenuSettings.HasManyLevels
    Public Property IsLayoutEmpty As Boolean Implements ISystemMenuSettings.IsLayoutEmpty
    ''' <summary>
    ''' Availability and enablement are stored as independent flags.
    ''' </summary>
    Public Property IsLogixAvailable As Boolean Implements ISystemMenuSettings.IsLogixAvailable
    Public Property IsLogixEnabled As Boolean Implements ISystemMenuSettings.IsLogixEnabled
    ''' <summary>
    ''' Client and server roles are separate flags; nothing here stops both from being True.
    ''' </summary>
    Public Property IsRemotePlanningClient As Boolean Implements ISystemMenuSettings.IsRemotePlanningClient
    Public Property IsRemotePlanningServer As Boolean Implements ISystemMenuSettings.IsRemotePlanningServer
    Public Property MarkupModeEnabled As Boolean Implements ISystemMenuSettings.MarkupModeEnabled
    Public Property MaterialFlowsAvailable As Boolean Implements ISystemMenuSettings.MaterialFlowsAvailable
    Public Property NetLoadPossible As Boolean Implements ISystemMenuSettings.NetLoadPossible
    Public Property SnapActive As Boolean Implements ISystemMenuSettings.SnapActive
    Public Property ViewPortsAvailable As Boolean Implements ISystemMenuSettings.ViewPortsAvailable
    Public Property ZoomWindowActive As Boolean Implements ISystemMenuSettings.ZoomWindowActive

End Class
