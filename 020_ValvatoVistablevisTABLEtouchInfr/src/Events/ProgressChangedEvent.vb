' Declares two Prism event types with untyped Object payloads, one for progress and one for
' status-bar information.
Namespace Events
    Public Class ProgressChangedEvent
        Inherits Prism.Events.PubSubEvent(Of Object)
    End Class

    Public Class StatusBarInformationChangedEvent
        Inherits Prism.Events.PubSubEvent(Of Object)
    End Class

End Namespace
