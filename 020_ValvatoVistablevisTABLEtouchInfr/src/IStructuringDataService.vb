' Declares structuring: data retrieval, marking machines and rankings by method and subsystem,
' export, and a RequestToShowGUI event paired with ShowGUI.
Option Strict On
Option Explicit On
Public Interface IStructuringDataService

    Function GetData(Optional selectionOnly As Boolean = False) As Object

    Sub MarkMachine(name As String)
    Sub MarkRanking(method As Integer, subSystem As Integer)

    Sub UnmarkRanking()

    Sub Export(method As Integer, subSystem As Integer)
    Event RequestToShowGUI()
    Sub ShowGUI()
    ReadOnly Property IsActive() As Boolean

End Interface
