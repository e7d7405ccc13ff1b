''' <summary>
''' Holds settings for the X, Y and Z axes. Each axis has a count, an integer spacing, and flags
''' that enable it or reverse its direction. The record also holds a selection count and a mode.
''' Every value starts at zero or False until a caller fills it in.
''' </summary>
Public Class ArraySettingsImplementation
    Implements IArraySettings

    Public Property SelectionCount As Integer Implements IArraySettings.SelectionCount
    Public Property CountX As Integer Implements IArraySettings.CountX
    Public Property CountY As Integer Implements IArraySettings.CountY
    Public Property CountZ As Integer Implements IArraySettings.CountZ
    Public Property IsXDirectionEnabled As Boolean Implements IArraySettings.IsXDirectionEnabled
    Public Property IsXDirectionReversed As Boolean Implements IArraySettings.IsXDirectionReversed
    Public Property IsYDirectionEnabled As Boolean Implements IArraySettings.IsYDirectionEnabled
    Public Property IsYDirectionReversed As Boolean Implements IArraySettings.IsYDirectionReversed
    Public Property IsZDirectionEnabled As Boolean Implements IArraySettings.IsZDirectionEnabled
    Public Property IsZDirectionReversed As Boolean Implements IArraySettings.IsZDirectionReversed
    Public Property Mode As ArrayModeEnum.ArrayMode Implements IArraySettings.Mode

    ''' <summary>
    ''' Spacings are whole numbers, so fractional distances cannot be stored.
    ''' </summary>
    Public Property SpacingX As Integer Implements IArraySettings.SpacingX
    Public Property SpacingY As Integer Implements IArraySettings.SpacingY
    Public Property SpacingZ As Integer Implements IArraySettings.SpacingZ
End Class
