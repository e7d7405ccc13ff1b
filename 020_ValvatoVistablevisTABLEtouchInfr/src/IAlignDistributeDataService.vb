' Declares align-and-distribute operations: PrepareData returns an integer, commands and distances
' are passed in, and Apply or Cancel concludes.
Option Strict On
Option Explicit On
Public Interface IAlignDistributeDataService
    Function PrepareData() As Integer
    Sub Command(value As AlignDistributeCommand)
    Sub Apply()
    Sub Cancel()
    Sub NotifiyStatusInformationDescription(value As AlignDistributeCommand)
    Sub SetToDistanceHorizontally(value As Integer) 'mm
    Sub SetToDistanceVertically(value As Integer) 'mm
End Interface
