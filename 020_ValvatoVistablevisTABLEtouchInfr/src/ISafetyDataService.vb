''' <summary>
''' Machine checking with group and scaling options, plus centring, selecting and unmarking
''' machines.
''' </summary>
Public Interface ISafetyDataService


    Sub Initialize()
    Sub CentreAndSelectMachine(ByVal name As String)
    Sub UnmarkMachines()
    Sub BeginCheck(ByVal ignoreCollisionsWithinGroups As Boolean, ByVal checkScaledObjects As Boolean)
    Sub Shutdown()
    Sub CancelCheck()
End Interface
