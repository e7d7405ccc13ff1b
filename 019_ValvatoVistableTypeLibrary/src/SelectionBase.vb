' Base for selections of layout objects, kept in a KeyedCollection keyed by each object's Guid, so
' an object is held once and can be found or removed by Guid. Every insert, remove, replace or
' clear passes through the overridden hooks, which raise CollectionChanged only after the base
' collection has changed. Derived classes supply the merged property bag and may override the item
' accessors, which return Nothing here.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes

Public MustInherit Class SelectionBase
    Inherits KeyedCollection(Of Guid, ILayoutObject)
    Implements ISelection

    Public Event CollectionChanged As NotifyCollectionChangedEventHandler Implements ISelection.CollectionChanged

    Public MustOverride ReadOnly Property MergedPropertyBag As IMergedPropertyBag Implements ISelection.MergedPropertyBag

    Protected Overrides Sub ClearItems()
        MyBase.ClearItems()
        RaiseEvent CollectionChanged(Me, New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset))
    End Sub

    Protected Overrides Sub InsertItem(index As Integer, item As ILayoutObject)
        MyBase.InsertItem(index, item)
        RaiseEvent CollectionChanged(Me, New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Add, item, index))
    End Sub

    Protected Overrides Sub RemoveItem(index As Integer)
        ' Read before removal, because after MyBase.RemoveItem the index points at the next item
        ' or is out of range.
        Dim removedItem As ILayoutObject = Me(index)
        MyBase.RemoveItem(index)
        RaiseEvent CollectionChanged(Me, New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Remove, removedItem))
    End Sub
    Protected Overrides Sub SetItem(index As Integer, item As ILayoutObject)
        MyBase.SetItem(index, item)
        RaiseEvent CollectionChanged(Me, New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Replace, item, index))
    End Sub

    ''' <summary>
    ''' Adding a second object with the same Guid makes the base collection throw ArgumentException;
    ''' a Nothing item fails here on item.Guid.
    ''' </summary>
    Protected Overrides Function GetKeyForItem(item As ILayoutObject) As Guid
        Return item.Guid
    End Function

    Public Overridable Function BoundingBoxZ() As IBoundingBoxResult Implements ISelection.BoundingBoxZ
        Return Nothing
    End Function

    Public Shadows Sub Add(item As ILayoutObject) Implements ISelection.Add
        MyBase.Add(item)
    End Sub

    Public Shadows Sub Clear() Implements ISelection.Clear
        MyBase.Clear()
    End Sub

    Public Overridable Function FirstItem() As ILayoutObject Implements ISelection.FirstItem
        Return Nothing
    End Function

    ''' <summary>
    ''' Nothing converts to the default of T, for example 0 when T is Integer.
    ''' </summary>
    Public Overridable Function FirstItem(Of T)() As T Implements ISelection.FirstItem
        Return Nothing
    End Function


    ''' <summary>
    ''' For a missing Guid the base returns False, so nothing is removed and no event is raised.
    ''' </summary>
    Public Shadows Sub Remove(guid As System.Guid) Implements ISelection.Remove
        MyBase.Remove(guid)
    End Sub

    Public Overridable Function SecondItem() As ILayoutObject Implements ISelection.SecondItem
        Return Nothing
    End Function

End Class
