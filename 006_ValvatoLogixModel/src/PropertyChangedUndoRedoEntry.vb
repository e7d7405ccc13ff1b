''' <summary>
''' Stores one property change and replays it by reflection: Undo writes the old value back and Redo
''' the new one, looking up the property by name on the object's runtime type each time.
''' </summary>
Public Class PropertyChangedUndoRedoEntry
	Inherits UndoRedoEntry
	Public Sub New(obj As Object, [property] As String, oldValue As Object, newValue As Object)
		changedObject = obj
		Me.[property] = [property]
		Me.oldValue = oldValue
		Me.newValue = newValue
	End Sub


	Public Overrides Sub Undo()
		' GetProperty matches only a public property with this exact name; if none is found it
		' returns Nothing and this call throws.
		changedObject.GetType().GetProperty([property]).SetValue(changedObject, oldValue, Nothing)
	End Sub


	Public Overrides Sub Redo()
		changedObject.GetType().GetProperty([property]).SetValue(changedObject, newValue, Nothing)
	End Sub
	Private changedObject As Object
	Private [property] As String
	Private oldValue As Object
	Private newValue As Object
End Class
