Imports System.Collections.Generic
Imports System.Collections.Specialized
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes

''' <summary>
''' This interface defines the selection services which are used for manipulating
''' objects on the editor surface
''' </summary>
''' <remarks></remarks>
Public Interface ISelection
    Inherits _
        IEnumerable(Of ILayoutObject), _
        ICollection(Of ILayoutObject), _
        IList(Of ILayoutObject), _
        INotifyCollectionChanged

    ' commmon
    ''' <summary>
    ''' Give a collection of properties holded by the elements included in this selection
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property MergedPropertyBag() As IMergedPropertyBag
    ''' <summary>
    ''' Remove the flag of being selected on objects with listed Guid from the selection
    ''' </summary>
    ''' <param name="guid"></param>
    ''' <remarks></remarks>
    Sub Remove(ByVal guid As Guid)
    ''' <summary>
    ''' Add objects to the selection
    ''' </summary>
    ''' <param name="item">The object to add to the selection</param>
    ''' <remarks></remarks>
    Overloads Sub Add(ByVal item As ILayoutObject)
    ''' <summary>
    ''' Clear the selection
    ''' </summary>
    ''' <remarks></remarks>
    Overloads Sub Clear()

    ''' <summary>
    ''' Returns a Boundingbox out of all objects included in the selection
    ''' </summary>
    ''' <remarks></remarks>
    Function BoundingBoxZ() As IBoundingBoxResult

    ''' <summary>
    ''' Returns the first ILayoutObject
    ''' </summary>
    ''' <remarks></remarks>
    Function FirstItem() As ILayoutObject

    ''' <summary>
    ''' Returns the second ILayoutObject
    ''' </summary>
    ''' <remarks></remarks>
    Function SecondItem() As ILayoutObject
    ''' <summary>
    ''' Returns the desired type of the first ILayoutObject item.
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <remarks></remarks>
    Function FirstItem(Of T)() As T

End Interface
