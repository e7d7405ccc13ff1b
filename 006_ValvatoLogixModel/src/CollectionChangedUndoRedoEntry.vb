Imports System.Collections.Generic
Imports System.Collections.Specialized
Imports System.Collections

''' <summary>
''' Reverses or reapplies one collection change event on the list it came from. Undo and Redo do
''' nothing for Replace and Reset, because no case changes the list for them.
''' </summary>
Public Class CollectionChangedUndoRedoEntry
	Inherits UndoRedoEntry
	Public Sub New(collection As IList, eventArgs As NotifyCollectionChangedEventArgs)
		Me.collection = collection
		Me.eventArgs = eventArgs
	End Sub


	Public Overrides Sub Undo()
		Select Case eventArgs.Action
			Case NotifyCollectionChangedAction.Add
				' Added items are removed by equality, so when the list holds duplicates the first
				' equal element is the one removed.
				For Each i In eventArgs.NewItems
					collection.Remove(i)
				Next

			Case NotifyCollectionChangedAction.Remove
				' Old items go back in order from their original starting index. The Remove before
				' Insert keeps an item that is still present from appearing twice.
				Dim index As Integer = eventArgs.OldStartingIndex
				For Each i In eventArgs.OldItems
					collection.Remove(i)
					collection.Insert(index, i)
					index += 1
				Next

			Case NotifyCollectionChangedAction.Move
				' Moved items are taken out and put back starting at the old index, which restores
				' the position they had before the move.
				Dim index As Integer = eventArgs.OldStartingIndex
				For Each i In eventArgs.NewItems
					collection.Remove(i)
					collection.Insert(index, i)
					index += 1
				Next

			Case NotifyCollectionChangedAction.Replace
				'===================================================
				' Instead of implementing special code the
				' collection is simply replaced. The real control-
				' ling of the object structure is done by the parent
				' control.
				'===================================================
		End Select
	End Sub


	Public Overrides Sub Redo()
		Select Case eventArgs.Action
			Case NotifyCollectionChangedAction.Add
				' Added items are reinserted at their original NewStartingIndex, each one removed
				' first so it is never held twice.
				Dim index As Integer = eventArgs.NewStartingIndex
				For Each i In eventArgs.NewItems
					collection.Remove(i)
					collection.Insert(index, i)
					index += 1
				Next

			Case NotifyCollectionChangedAction.Remove
				For Each i In eventArgs.OldItems
					collection.Remove(i)
				Next

			Case NotifyCollectionChangedAction.Move
				Dim index As Integer = eventArgs.NewStartingIndex
				For Each i In eventArgs.OldItems
					collection.Remove(i)
					collection.Insert(index, i)
					index += 1
				Next

			Case NotifyCollectionChangedAction.Replace
				'===================================================
				' Instead of implementing special code the
				' collection is simply replaced. The real control-
				' ling of the object structure is done by the parent
				' control.
				'===================================================
		End Select
	End Sub


	Private eventArgs As NotifyCollectionChangedEventArgs
	Private collection As IList
End Class
