Imports System.Collections.Generic
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes

''' <summary>
''' This defines the project entity
''' </summary>
Public Interface IProject

    ''' <summary>
    ''' Groups a project's author, saved version, layout and the list of files that belong to it.
    ''' </summary>
    Property Author() As String
    ''' <summary>
    ''' This gives back the version of vistable if the project was saved
    ''' by vistable, else a excetion will be thrown
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property SavedVersion() As Version
    ''' <summary>
    ''' This initiates the project with layout elements
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Layout() As ILayout
    ''' <summary>
    ''' This interface presents serverals files arround the project itself
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Files() As List(Of String)
End Interface
