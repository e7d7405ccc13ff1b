Imports System.Collections.Generic

''' <summary>
''' Base of every journal entry. Redo must reapply exactly what Undo reverts, because the journal
''' calls both on the same entry in turn.
''' </summary>
Public MustInherit Class UndoRedoEntry

	''' <summary>
	''' Undoes the action that the entry represents.
	''' </summary>
	Public MustOverride Sub Undo()


	''' <summary>
	''' Redoes the action that the entry represents.
	''' </summary>
	Public MustOverride Sub Redo()

End Class


''' <summary>
''' A change set is a single addressable entity in the undo-redo
''' journal that may contain any number of atomic change entries.
''' </summary>
''' 
Public Class UndoRedoChangeSet
	Inherits UndoRedoEntry
	''' <summary>
	''' Friend so the journal can append straight into the open change set.
	''' </summary>
	Friend entries As List(Of UndoRedoEntry)


	''' <summary>
	''' Constructor.
	''' </summary>
	''' 
	Public Sub New()
		entries = New List(Of UndoRedoEntry)()
	End Sub


	''' <summary>
	''' Undoes the action contained in the change set.
	''' </summary>
	''' 
	Public Overrides Sub Undo()
		' Entries are undone backwards so that later changes, which may rely on earlier ones, are
		' reverted first.
		For i As Integer = entries.Count - 1 To 0 Step -1
			entries(i).Undo()
		Next
	End Sub


	''' <summary>
	''' Redoes the action contained in the change set.
	''' </summary>
	''' 
	Public Overrides Sub Redo()
		For Each e As UndoRedoEntry In entries
			e.Redo()
		Next
	End Sub
End Class
