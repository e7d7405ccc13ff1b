' Tracks performed actions and raises AutoSaveRequired; monitoring can be suspended, reset and
' queried for changes.
Namespace Touch
    Public Interface IAutoSaveMonitoringService
        Event AutoSaveRequired()
        Sub StartMonitoring()
        Sub ActionPerformed()
        Property IsSuspended As Boolean
        Sub Reset()
        ReadOnly Property HasChanges As Boolean

    End Interface
End Namespace
