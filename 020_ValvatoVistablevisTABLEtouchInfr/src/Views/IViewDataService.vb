' Declares a store of IView items, kept in an observable collection for binding, with create,
' restore, update and delete, plus the last view used.
Imports System.Collections.ObjectModel
Imports Valvato.Vistable.TypeLibrary

Namespace Views
  Public Interface IViewDataService
    Property LastView As IView

    Property Views As ObservableCollection(Of IView)

    Sub Restore(item As IView, keepCamera As Boolean)

    Sub Create(name As String)

    Function GetCurrentView(Optional ByVal name As String = "") As IView

    Sub Update(item As IView)

    Sub Delete(item As IView)
  End Interface
End Namespace
