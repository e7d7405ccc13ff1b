' Stand-in for Prism's event aggregator (Prism is not served here). Written from the project's callers:
' PubSubEvent(Of T) with Subscribe/Publish/Unsubscribe, IEventAggregator/EventAggregator.GetEvent(Of T).

Namespace Prism.Events

    ''' <summary>Token handed back by Subscribe; pass it to Unsubscribe.</summary>
    Public Class SubscriptionToken
    End Class

    ''' <summary>Base of all events kept by an event aggregator.</summary>
    Public MustInherit Class EventBase
    End Class

    ''' <summary>An event with a payload of type T: subscribers are called in order on Publish.</summary>
    Public Class PubSubEvent(Of TPayload)
        Inherits EventBase

        Private ReadOnly _subscriptions As New List(Of KeyValuePair(Of SubscriptionToken, Action(Of TPayload)))

        ''' <summary>Registers an action called on each Publish.</summary>
        Public Function Subscribe(action As Action(Of TPayload)) As SubscriptionToken
            Dim token As New SubscriptionToken()
            SyncLock _subscriptions
                _subscriptions.Add(New KeyValuePair(Of SubscriptionToken, Action(Of TPayload))(token, action))
            End SyncLock
            Return token
        End Function

        ''' <summary>Calls every subscribed action with the payload.</summary>
        Public Sub Publish(payload As TPayload)
            Dim actions As List(Of Action(Of TPayload))
            SyncLock _subscriptions
                actions = _subscriptions.Select(Function(s) s.Value).ToList()
            End SyncLock
            For Each a In actions
                a(payload)
            Next
        End Sub

        ''' <summary>Removes the subscription of the given token.</summary>
        Public Sub Unsubscribe(token As SubscriptionToken)
            SyncLock _subscriptions
                _subscriptions.RemoveAll(Function(s) s.Key Is token)
            End SyncLock
        End Sub

        ''' <summary>Removes the subscriptions of the given action.</summary>
        Public Sub Unsubscribe(action As Action(Of TPayload))
            SyncLock _subscriptions
                _subscriptions.RemoveAll(Function(s) s.Value.Equals(action))
            End SyncLock
        End Sub

    End Class

    ''' <summary>Hands out one event instance per event type.</summary>
    Public Interface IEventAggregator
        Function GetEvent(Of TEventType As {EventBase, New})() As TEventType
    End Interface

    ''' <summary>Keeps one instance of each event type asked for.</summary>
    Public Class EventAggregator
        Implements IEventAggregator

        Private ReadOnly _events As New Dictionary(Of Type, EventBase)

        Public Function GetEvent(Of TEventType As {EventBase, New})() As TEventType Implements IEventAggregator.GetEvent
            SyncLock _events
                Dim ev As EventBase = Nothing
                If Not _events.TryGetValue(GetType(TEventType), ev) Then
                    ev = New TEventType()
                    _events(GetType(TEventType)) = ev
                End If
                Return DirectCast(ev, TEventType)
            End SyncLock
        End Function
    End Class

End Namespace
