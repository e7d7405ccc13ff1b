''' <summary>
''' An entry for a recently used document. FileName holds the name with extension, FilePath the
''' location and LastChange the time of the last change.
''' </summary>
Public Interface IRecentDocument
    ''' <summary>
    ''' Path to Document
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property FilePath() As String
    ''' <summary>
    ''' Just the filename itself with extension
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property FileName() As String
    ''' <summary>
    ''' The last function in form for the project file last change
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property LastChange() As DateTime
    ''' <summary>
    ''' Some text of the program
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Description() As String
    ''' <summary>
    ''' Path to a preview picture
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property PreviewPicturePath() As String

End Interface
