''' <summary>
''' Implementation ist im application layer Model.Array
''' </summary>
Public Interface IArraySettings
    ''' <summary>
    ''' Element counts per axis; SpacingX to SpacingZ give the gaps along the same three axes.
    ''' </summary>
    Property CountX As Integer
    Property CountY As Integer
    Property CountZ As Integer
    Property SpacingX As Integer
    Property SpacingY As Integer
    Property SpacingZ As Integer
    ''' <summary>
    ''' Flags set per axis: the Reversed group and the Enabled group each hold one independent
    ''' Boolean for X, Y and Z.
    ''' </summary>
    Property IsXDirectionReversed As Boolean
    Property IsYDirectionReversed As Boolean
    Property IsZDirectionReversed As Boolean
    Property IsXDirectionEnabled As Boolean
    Property IsYDirectionEnabled As Boolean
    Property IsZDirectionEnabled As Boolean

    Property SelectionCount As Integer

    ''' <summary>
    ''' Mode is typed by the nested ArrayMode enum.
    ''' </summary>
    Property Mode() As ArrayModeEnum.ArrayMode
End Interface
