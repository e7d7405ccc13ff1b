' Declares a Prism event whose payload is a list of IHierarchicalObjectWithGuid items.
Imports Prism.Events

Namespace Events.LayoutExplorer
    Public Class SelectedTreeObjectsChangedEvent
        Inherits PubSubEvent(Of List(Of IHierarchicalObjectWithGuid))

    End Class
End Namespace
