' Declares search over layout objects: GetData returns a collection, and lists of objects are
' added to or removed from the selection.
Imports Valvato.Vistable.TypeLibrary
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes

Public Interface ISearchDataService
    Function GetData() As ILayoutObjectCollection
    Sub OnMultipleObjectsSelectedInList()
    Sub AddToVttSelection(los As List(Of ILayoutObject), Optional centerSelection As Boolean = False)
    Sub RemoveFromVttSelection(los As List(Of ILayoutObject))

End Interface
