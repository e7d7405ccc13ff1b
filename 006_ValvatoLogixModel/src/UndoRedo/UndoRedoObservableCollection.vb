Imports System.Collections
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized

Namespace UndoRedo
Public Class UndoRedoObservableCollection(Of T)
	Inherits ObservableCollection(Of T)
#Region " Members "

	Private journal As UndoRedoJournal

#End Region


#Region " Class Methods "

	''' <summary>
	''' Constructor.
	''' </summary>
	''' 
	''' <param name="journal">
	''' An UndoRedoJournal used for undo operations.
	''' </param>
	''' 
	Public Sub New(journal As UndoRedoJournal)
		Me.journal = journal
	End Sub


	''' <summary>
	''' Raises the CollectionChanged event.
	''' </summary>
	''' 
	''' <param name="e">The event data.</param>
	''' 
	Protected Overrides Sub OnCollectionChanged(e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
		' Subscribers see the change before it is journaled. The journal skips it while
		' RecordChanges is False or an undo is running.
		MyBase.OnCollectionChanged(e)
		' Passing Me means the undo later acts on this same collection instance.
		journal.AddUndoRedoEntry(Me, e)
	End Sub

#End Region

End Class
End Namespace
