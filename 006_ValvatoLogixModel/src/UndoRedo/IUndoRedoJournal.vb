Imports System.Collections
Imports System.Collections.Specialized

Namespace UndoRedo
''' <summary>
''' Callers report each change through AddUndoRedoEntry. Changes bracketed by BeginChangeSet and
''' EndChangeSet form one step, so a single Undo or Redo step reverses or reapplies them all.
''' </summary>
Public Interface IUndoRedoJournal 

	''' <summary>
	''' Specifies whether changes are recorded.
	''' </summary>
	''' 
	Property RecordChanges As Boolean


	''' <summary>
	''' Adds an undo-redo entry for a notify collection changed event.
	''' </summary>
	''' 
	Sub AddUndoRedoEntry(collection As IList, eventArgs As NotifyCollectionChangedEventArgs)
	

	''' <summary>
	''' Adds an undo-redo entry for a property changed event of an object.
	''' </summary>
	''' 
	Sub AddUndoRedoEntry(entity As Object, [property] As String, oldValue As Object, newValue As Object)


	''' <summary>
	''' Undoes the specified number of actions.
	''' </summary>
	Sub Undo(steps As Integer)


	''' <summary>
	''' Redoes the specified number of actions.
	''' </summary>
	Sub Redo(steps As Integer)


	'''<summary>
	''' Resets the undo-redo journal.
	'''</summary>
	Sub Reset()


	''' <summary>
	''' Marks the beginning of an atomic undo-redo operation.
	''' </summary>
	''' 
	Sub BeginChangeSet()


	''' <summary>
	''' Marks the end of an atomic undo-redo operation.
	''' </summary>
	''' 
	Sub EndChangeSet()


	''' <summary>
	''' Returns the number of undo operations.
	''' </summary>
	''' 
	Function ExecutableUndoActions() As Integer


	''' <summary>
	''' Returns the number of redo operations.
	''' </summary>
	Function ExecutableRedoActions() As Integer


	''' <summary>
	''' The event is triggered when the journal has changed.
	''' </summary>
	Event Changed As EventHandler
End Interface
End Namespace
