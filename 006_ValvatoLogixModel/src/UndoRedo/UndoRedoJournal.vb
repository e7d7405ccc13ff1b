Imports System.Collections
Imports System.Collections.Generic
Imports System.Collections.Specialized

Namespace UndoRedo
''' <summary>
''' Linear history. A currentPos of -1 means nothing is undone; otherwise the first currentPos
''' entries are applied and those from currentPos on can be redone.
''' </summary>
Public Class UndoRedoJournal
	Implements IUndoRedoJournal


#Region " Members "

	Private executingUndoRedo As Boolean = False
	Private currentPos As Integer = -1
	Private entries As List(Of UndoRedoEntry) = New List(Of UndoRedoEntry)()
	Private changeSet As UndoRedoChangeSet

#End Region


#Region " Properties "

	Private _RecordChanges As Boolean = True
	Public Property RecordChanges As Boolean Implements IUndoRedoJournal.RecordChanges
		Get
			Return _RecordChanges
		End Get
		Set (value As Boolean)
			_RecordChanges = value
		End Set
	End Property


	Public ReadOnly Property Count
		Get
			Return entries.Count
		End Get
	End Property


	''' <summary>
	''' Adds an undo-redo entry for a notify collection changed event.
	''' </summary>
	''' 
	Public Sub AddUndoRedoEntry(collection As IList, eventArgs As NotifyCollectionChangedEventArgs) Implements IUndoRedoJournal.AddUndoRedoEntry
		' executingUndoRedo keeps the setters and collection events fired by Undo and Redo from
		' being logged as new edits.
		If executingUndoRedo Or Not RecordChanges Then Return

		' A new edit after an undo drops the redo tail. For example, with 5 entries and currentPos
		' 3, entries 3 and 4 are discarded.
		If Not currentPos = -1 Then
			entries = entries.GetRange(0, currentPos)
			currentPos = -1
		End If

		If changeSet Is Nothing Then
			entries.Add(New CollectionChangedUndoRedoEntry(collection, eventArgs))
			OnChanged()

		Else
			' Inside a change set the entry is held back, and Changed is not raised until
			' EndChangeSet.
			changeSet.entries.Add(New CollectionChangedUndoRedoEntry(collection, eventArgs))
		End If
	End Sub


	''' <summary>
	''' Adds an undo-redo entry for a property changed event of an object.
	''' </summary>
	''' 
	Public Sub AddUndoRedoEntry(entity As Object, [property] As String, oldValue As Object, newValue As Object) Implements IUndoRedoJournal.AddUndoRedoEntry
		If executingUndoRedo Or Not RecordChanges Then Return

		If Not currentPos = -1 Then
			entries = entries.GetRange(0, currentPos)
			currentPos = -1
		End If

		If changeSet Is Nothing Then
			entries.Add(New PropertyChangedUndoRedoEntry(entity, [property], oldValue, newValue))
			OnChanged()

		Else
			changeSet.entries.Add(New PropertyChangedUndoRedoEntry(entity, [property], oldValue, newValue))
		End If
	End Sub


	''' <summary>
	''' Undoes the specified number of actions.
	''' </summary>
	Public Sub Undo(steps As Integer) Implements IUndoRedoJournal.Undo
		executingUndoRedo = True
		Try
			Dim numSteps As Integer = 0
			' top is the number of applied entries. For example, with 4 entries, currentPos -1 and
			' steps 2, entries 3 and 2 are undone and currentPos becomes 2. A step count larger
			' than the history stops at 0.
			Dim top As Integer = If((currentPos = -1), entries.Count, currentPos)
			While numSteps < steps
				If top - numSteps - 1 < 0 Then
					Exit While
				End If
				entries(top - numSteps - 1).Undo()
				numSteps += 1
			End While
			' Neither Undo nor Redo raises Changed.
			currentPos = top - numSteps
		Finally
			executingUndoRedo = False
		End Try
	End Sub


	''' <summary>
	''' Redoes the specified number of actions.
	''' </summary>
	Public Sub Redo(steps As Integer) Implements IUndoRedoJournal.Redo
		If currentPos = -1 Then Return

		executingUndoRedo = True
		Try
			Dim idx As Integer = currentPos
			' Redo stops at the end of the list. currentPos then equals entries.Count rather than
			' -1, so the next edit trims nothing.
			While idx < currentPos + steps AndAlso idx < entries.Count
				entries(idx).Redo()
				idx += 1
			End While
			currentPos = idx
		Finally
			executingUndoRedo = False
		End Try
	End Sub


	''' <summary>
	''' Resets the undo-redo journal.
	''' </summary>
	Public Sub Reset() Implements IUndoRedoJournal.Reset
		entries.Clear()
		executingUndoRedo = False
		currentPos = -1
		OnChanged()
	End Sub


	''' <summary>
	''' Marks the beginning of an atomic undo-redo operation.
	''' </summary>
	''' 
	Public Sub BeginChangeSet() Implements IUndoRedoJournal.BeginChangeSet
		' A nested BeginChangeSet reuses the open set, so the first EndChangeSet closes the whole
		' group.
		If changeSet Is Nothing Then changeSet = New UndoRedoChangeSet()
	End Sub


	''' <summary>
	''' Marks the end of an atomic undo-redo operation.
	''' </summary>
	''' 
	Public Sub EndChangeSet() Implements IUndoRedoJournal.EndChangeSet
		' Without an open change set, as after an inner EndChangeSet closed the group, nothing
		' happens. An empty set is discarded so that no empty undo step appears.
		If changeSet Is Nothing Then Return
		If changeSet.entries.Count > 0 Then
			entries.Add(changeSet)
			OnChanged()
		End If
		changeSet = Nothing
	End Sub


	''' <summary>
	''' Returns the number of undo operations.
	''' </summary>
	''' 
	Public Function ExecutableUndoActions() As Integer Implements IUndoRedoJournal.ExecutableUndoActions
		If currentPos = -1 Then
			Return entries.Count
		Else
			Return currentPos
		End If
	End Function


	''' <summary>
	''' Returns the number of redo operations.
	''' </summary>
	Public Function ExecutableRedoActions() As Integer Implements IUndoRedoJournal.ExecutableRedoActions
		If currentPos = -1 Then
			' -1 means nothing has been undone. It is distinct from 0, which is returned after all
			' undone steps have been redone.
			Return -1
		Else
			Return (entries.Count - currentPos)
		End If
	End Function
#End Region


#Region " Events "

	''' <summary>
	''' The event is triggered when the journal has changed.
	''' </summary>
	Public Event Changed As EventHandler Implements IUndoRedoJournal.Changed

	Protected Sub OnChanged()
		RaiseEvent Changed(Me, EventArgs.Empty)
	End Sub

#End Region

End Class
End Namespace
