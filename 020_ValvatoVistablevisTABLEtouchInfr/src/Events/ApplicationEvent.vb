' Declares the event types that parts of the application exchange through a Prism event
' aggregator, plus two small payload classes for shape position changes. Each event class adds no
' members. Its type acts as the channel key, because the aggregator hands out one instance per
' event type, and its type argument fixes what Publish passes and Subscribe receives. Most events
' use Object, so subscribers must cast the payload to whatever the publisher sent; a few are typed
' with a property-change list, an ISelection or a Boolean. Two classes with the same payload type
' are still separate channels.
Imports System.Diagnostics.Contracts
Imports Prism.Events
Imports Valvato.Vistable.visTABLEtouch.Infrastructure.Events.LayoutExplorer

Namespace Events

    Public Class ExitApplicationEvent
        Inherits PubSubEvent(Of Object)

    End Class

    Public Class LayoutLoadedEvent
        Inherits PubSubEvent(Of Object)

    End Class

    Public Class LayoutSaved
        Inherits PubSubEvent(Of Object)

    End Class

    Public Class LayoutSaving
        Inherits PubSubEvent(Of Object)

    End Class

    Public Class NetworkSelectorFinishConstructionEvent
        Inherits PubSubEvent(Of Object)

    End Class


    Public Class ProjectOpenBeforeEvent
        Inherits PubSubEvent(Of Object)

    End Class

    Public Class SearchUpdateHierarchyRequestEvent
        Inherits PubSubEvent(Of Object)

    End Class

    Public Class SearchResultOnInvisibleLayerEvent
        Inherits PubSubEvent(Of Object)

    End Class

    Public Class NetworkSelectorNodeSetEvent
        Inherits PubSubEvent(Of Object)

    End Class

    Public Class NetworkSelectorSelectNetworkEvent
        Inherits PubSubEvent(Of Object)

    End Class

    Public Class DimensionShapeCreatedEvent
        Inherits PubSubEvent(Of Object)

    End Class

    Public Class DimensionShapesDeselected
        Inherits PubSubEvent(Of Object)

    End Class

    Public Class DimensionShapeSelectedEvent
        Inherits PubSubEvent(Of Object)

    End Class

    Public Class LayerChangedEvent
        Inherits PubSubEvent(Of Object)

    End Class

    Public Class LayoutEvaluationUpdateNetworksEvent
        Inherits PubSubEvent(Of Object)

    End Class


    Public Class LayoutEvaluationUpdateNetworkStatisticsEvent
        Inherits PubSubEvent(Of Object)

    End Class

    Public Class DIChartTrackingShotCancelEvent
        Inherits PubSubEvent(Of Object)

    End Class

    Public Class DIChartAxisUpdateEvent
        Inherits PubSubEvent(Of Object)

    End Class

    ''' <summary>
    ''' The payload is typed as a list, so a single Publish can report several property changes at
    ''' once.
    ''' </summary>
    Public Class LayoutObjectPropertyChangedEvent
        Inherits PubSubEvent(Of List(Of TypeLibrary.Events.LayoutObjectPropertyChangedEventArg))

    End Class


    Public Class FloorSpaceFootPrintCalculationFinishedEvent
        Inherits PubSubEvent(Of Object)

    End Class

    Public Class FloorSpaceFootPrintCalculationProgressEvent
        Inherits PubSubEvent(Of Object)

    End Class

    Public Class ReplacementShowEvent
        Inherits PubSubEvent(Of Object)

    End Class

    Public Class RulerUpdateEvent
        Inherits PubSubEvent(Of Object)

    End Class

    ''' <summary>
    ''' Obsolete with the error flag set, so any code that names this type fails to compile.
    ''' ShapePositionChangedEventInformation below stays usable on its own.
    ''' </summary>
    <Obsolete("", True)>
    Public Class ShapePositionChangedEvent
        Inherits PubSubEvent(Of Object)


    End Class


    Public Class ShapeZPositionChangedEvent
        Inherits PubSubEvent(Of Object)


    End Class

    Public Class SafetyUpdateCollisionsEvent
        Inherits PubSubEvent(Of Object)

    End Class

    Public Class SafetyUpdateProgressEvent
        Inherits PubSubEvent(Of Object)

    End Class


    ''' <summary>
    ''' Carries an ISelection rather than Object, so the compiler checks what publishers send.
    ''' </summary>
    Public Class SelectionChangedEvent
        Inherits PubSubEvent(Of TypeLibrary.ISelection)

    End Class

    Public Class SelectionClearedEvent
        Inherits PubSubEvent(Of Object)

    End Class


    ''' <summary>
    ''' Immutable after construction: the properties are read-only and only a constructor can set
    ''' them. The parameterless constructor leaves the coordinates and angle at 0 and UniqueId as
    ''' Nothing.
    ''' </summary>
    Public Class ShapePositionChangedEventInformation

        Public ReadOnly Property PosX As Double
        Public ReadOnly Property PosY As Double
        Public ReadOnly Property Angle As Double
        Public ReadOnly Property UniqueId As String

        Public Sub New()

        End Sub

        Public Sub New(x As Double, y As Double, angle As Double, uniqueId As String)
            ' Assigns the hidden backing fields of the read-only auto-properties. VB names these
            ' _PosX and so on and ignores case, so _posX refers to the same field.
            _posX = x
            _posY = y
            _angle = angle
            _uniqueId = uniqueId
        End Sub

    End Class

    ''' <summary>
    ''' Unlike the position class, Value can be set after construction; it defaults to 0.0.
    ''' </summary>
    Public Class ShapeZPositionChangedEventInformation

        Public Property Value As Double

        Public Sub New()
            Value = 0.0
        End Sub

        Public Sub New(value As Double)
            ' Me is required here. VB identifiers ignore case, so the parameter value hides the
            ' property Value, and without Me the parameter would be assigned to itself.
            Me.Value = value
        End Sub

    End Class

    Public Class StartMaterialFlowEditorEvent
        Inherits PubSubEvent(Of Object)

    End Class

    ''' <summary>
    ''' Both UI-blocking events carry a Boolean instead of Object; the meaning of the flag is agreed
    ''' between publishers and subscribers.
    ''' </summary>
    Public Class UIBlockingTaskFinishedEvent
        Inherits PubSubEvent(Of Boolean)

    End Class

    Public Class UIBlockingTaskStartEvent
        Inherits PubSubEvent(Of Boolean)

    End Class

    Public Class SafetyUpdateSelectionCheckedEvent
        Inherits PubSubEvent(Of Object)

    End Class

    Public Class CameraAvailabilityEvent
        Inherits PubSubEvent(Of Object)

    End Class

    ''' <summary>
    ''' ForceCloseEvent and CloseEvent are separate channels, so a subscriber to one receives
    ''' nothing published on the other.
    ''' </summary>
    Public Class ForceCloseEvent
        Inherits PubSubEvent(Of Object)

    End Class

    Public Class CloseEvent
        Inherits PubSubEvent(Of Object)

    End Class

    Public Class RequestApplicationObjectEvent
        Inherits PubSubEvent(Of Object)

    End Class

    Public Class ToggleEnableEvent
        Inherits PubSubEvent(Of Object)

    End Class

    Public Class SetDynamicMenuSettingsEvent
        Inherits PubSubEvent(Of Object)

    End Class

    Public Class ToggleStaticMenuEvent
        Inherits PubSubEvent(Of Object)

    End Class

    Public Class ToggleRotationEvent
        Inherits PubSubEvent(Of Object)

    End Class

    Public Class SetSystemMenuSettingsEvent
        Inherits PubSubEvent(Of Object)

    End Class

    Public Class SetStaticMenuSettingsEvent
        Inherits PubSubEvent(Of Object)

    End Class

    Public Class SetSourceEvent
        Inherits PubSubEvent(Of Object)

    End Class

    Public Class RenderToFileRequestEvent
        Inherits PubSubEvent(Of Object)

    End Class

    Public Class VisibilityEvent
        Inherits PubSubEvent(Of Object)

    End Class

    Public Class ActivateEvent
        Inherits PubSubEvent(Of Object)

    End Class

    Public Class CancelOperationEvent
        Inherits PubSubEvent(Of Object)

    End Class


    Public Class DIChartDataUpdateEvent
        Inherits PubSubEvent(Of Object)


    End Class

    Public Class XMLAttributesChangedEvent
        Inherits PubSubEvent(Of Object)

    End Class

    Public Class ApplicationCaptionChangedEvent
        Inherits PubSubEvent(Of Object)

    End Class

End Namespace
