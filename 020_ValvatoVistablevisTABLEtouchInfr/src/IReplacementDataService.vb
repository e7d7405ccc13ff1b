' Declares master replacement: GetData yields options for a chosen master, the selection is
' replaced, and the viewport is saved or restored.
Option Strict On
Option Explicit On
Imports Valvato.Vistable.TypeLibrary.Models

Public Interface IReplacementDataService

    Function GetData(selectedMaster As IMaster, show As Boolean) As IReplacementOptions
    Sub ReplaceCurrentSelection(replaceByMaster As IMaster, options As IReplacementOptions)
    Sub SaveAndChangeViewport()
    Sub RestoreViewport()
    Sub CancelReplacement()
End Interface
