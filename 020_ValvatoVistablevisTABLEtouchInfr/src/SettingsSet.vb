''' <summary>
''' Two ISettingsSet classes carry the same five layout settings: grid spacing, layout size in X and
''' Y, a notice and the project name. The types differ only in name, so code can tell an initial set
''' from an ordinary one by its type. The remark on the init set limits it to one use per document.
''' </summary>
Public Class SettingsInitSetImpl
    Implements ISettingsSet

    ''' <summary>
    ''' Attention: Only to be used once per document during node creation.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Numeric settings start at zero until a caller assigns them.
    ''' </summary>
    Public Property GridSpacing As Single Implements ISettingsSet.GridSpacing
    Public Property LayoutSizeX As Integer Implements ISettingsSet.LayoutSizeX
    Public Property LayoutSizeY As Integer Implements ISettingsSet.LayoutSizeY
    Public Property Notice As String = "" Implements ISettingsSet.Notice
    Public Property ProjectName As String = "" Implements ISettingsSet.ProjectName
End Class

''' <summary>
''' DTO
''' </summary>
''' <remarks></remarks>
Public Class SettingsSetImpl
    Implements ISettingsSet

    Public Sub New()

    End Sub

    Public Property GridSpacing As Single Implements ISettingsSet.GridSpacing
    Public Property LayoutSizeX As Integer Implements ISettingsSet.LayoutSizeX
    Public Property LayoutSizeY As Integer Implements ISettingsSet.LayoutSizeY
    ''' <summary>
    ''' Strings start empty, so readers need no Nothing check unless a caller sets one.
    ''' </summary>
    Public Property Notice As String = "" Implements ISettingsSet.Notice
    Public Property ProjectName As String = "" Implements ISettingsSet.ProjectName
End Class
