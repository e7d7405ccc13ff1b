' Keeps recent documents keyed by file path, capped at 25 entries, and reports each change through
' CollectionChanged. Each override lets the base collection change its contents first and then
' raises the matching event.
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized

Public Class KeyedRecentDocumentCollection
	Inherits KeyedCollection(Of String, RecentDocument)
	Implements INotifyCollectionChanged

	Protected Overrides Sub SetItem(index As Integer, item As RecentDocument)
		MyBase.SetItem(index, item)
		OnCollectionChanged(New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Replace, CObj(item), index))
	End Sub

	Protected Overrides Sub InsertItem(index As Integer, item As RecentDocument)
		MyBase.InsertItem(index, item)
		' Trims from the end. For example, inserting at index 0 into 25 items gives 26, and the
		' item at index 25 is removed. RemoveAt runs the RemoveItem override, so its Remove event
		' comes before this Add event.
		While Count > 25
			RemoveAt(25)
		End While
		OnCollectionChanged(New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Add, CObj(item), index))
	End Sub

	Protected Overrides Sub RemoveItem(index As Integer)
		' Read before removal so the event can name the removed item.
		Dim item = MyBase.Item(index)
		MyBase.RemoveItem(index)
		OnCollectionChanged(New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Remove, CObj(item)))
	End Sub

	Protected Overrides Sub ClearItems()
		MyBase.ClearItems()
		OnCollectionChanged(New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset))
	End Sub

	''' <summary>
	''' A second document with the same FilePath is rejected by the base collection with an
	''' ArgumentException.
	''' </summary>
	Protected Overrides Function GetKeyForItem(item As RecentDocument) As String
		Return item.FilePath
	End Function

	Protected Overridable Sub OnCollectionChanged(e As NotifyCollectionChangedEventArgs)
		RaiseEvent CollectionChanged(Me, e)
	End Sub

	Public Event CollectionChanged As NotifyCollectionChangedEventHandler Implements INotifyCollectionChanged.CollectionChanged
End Class
