' Pairs a list of layout object attributes with an untyped object reference. The constructor sets
' both and they stay publicly settable; the list is stored by reference, not copied.
Imports Valvato.Vistable.TypeLibrary.Primitives

Namespace Events

    Public Class XMLAttributesChangedEventInformation
        Public Sub New(attributes As List(Of ILayoutObjectAttribute), visTABLEObject As Object)
            Me.Attributes = attributes
            Me.VisTABLEObject = visTABLEObject
        End Sub

        Public Property Attributes As List(Of ILayoutObjectAttribute)
        Public Property VisTABLEObject As Object
    End Class

End Namespace
