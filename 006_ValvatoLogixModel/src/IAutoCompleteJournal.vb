Imports System.Collections.Generic

''' <summary>
''' Every method is generic, so the item type T is chosen on each call.
''' </summary>
Public Interface IAutoCompleteJournal

	''' <summary>
	''' Gets all items from an autocomplete text.
	''' </summary>
	Function GetItems(Of T)() As IEnumerable(Of T)


	''' <summary>
	''' Gets all items from an autocomplete text.
	''' </summary>
	Function GetAutoCompleteEntries(Of T)() As IEnumerable(Of IAutoCompleteEntry(Of T))


	''' <summary>
	''' Adds an autocomplete entry to the journal. 
	''' </summary>
	Sub Add(Of T)(entry As IAutoCompleteEntry(Of T))

End Interface
