' Stand-in for Prism's event aggregator (Prism is not served here). Written from the project's callers, which only
' derive their events from PubSubEvent(Of T) and create and hand on an EventAggregator as IEventAggregator.

Namespace Prism.Events

    ''' <summary>Base of all events kept by an event aggregator.</summary>
    Public MustInherit Class EventBase
    End Class

    ''' <summary>An event with a payload of type T.</summary>
    Public Class PubSubEvent(Of TPayload)
        Inherits EventBase
    End Class

    ''' <summary>The aggregator of the application's events.</summary>
    Public Interface IEventAggregator
    End Interface

    Public Class EventAggregator
        Implements IEventAggregator
    End Class

End Namespace
