''' <summary>
''' CurrentProject is the one project open for editing, and the open, close, save and new calls act
''' on it.
''' </summary>
Public Interface IProjectProviderService
    ''' <summary>
    ''' This property hold a relation to the project which is open for editing inside the application
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property CurrentProject() As IProject
    ''' <summary>
    ''' Open the project
    ''' </summary>
    ''' <param name="fullFilePath">The full file path of the project which must be opened</param>
    ''' <remarks></remarks>
    Sub OpenProject(ByVal fullFilePath As String)

    ''' <summary>
    ''' Close the opened project
    ''' </summary>
    ''' <remarks></remarks>
    Sub CloseProject()
    ''' <summary>
    ''' Save current opened project
    ''' </summary>
    ''' <remarks></remarks>
    Sub SaveProject()
    ''' <summary>
    ''' Create a new project for editing
    ''' </summary>
    ''' <remarks></remarks>
    Sub NewProject()
End Interface
