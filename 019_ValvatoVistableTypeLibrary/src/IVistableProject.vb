''' <summary>
''' Holds general properties for Vistable project files
''' </summary>
''' <remarks></remarks>
Public Interface IVistableProject
    ''' <summary>
    ''' Full filename and path of autorecovery file filename and path as String
    ''' </summary>
    ''' <remarks></remarks>
    Property AutoRecoveryFileFullName() As String
    ''' <summary>
    ''' Full filename and path of the layout file for checking if the project is saved
    ''' </summary>
    ''' <remarks></remarks>
    Property LayoutFullName() As String
    ''' <summary>
    ''' Filename of project file
    ''' </summary>
    ''' <remarks></remarks>
    Property ProjectFileName() As String
    ''' <summary>
    ''' Full filename (inclusive path) of the project file
    ''' </summary>
    ''' <remarks></remarks>
    Property ProjectFileFullName() As String
    ''' <summary>
    ''' Flag that controls if the project is a newly created version or not. This is used for
    ''' creating a project
    ''' </summary>
    ''' <remarks></remarks>
    Property NewState() As Boolean

    ''' <summary>
    ''' Path to temp folder in which the project is garly and gently decompressed after opening
    ''' </summary>
    ''' <remarks></remarks>
    Property TempFolderUsedForUnpacking() As String

End Interface
