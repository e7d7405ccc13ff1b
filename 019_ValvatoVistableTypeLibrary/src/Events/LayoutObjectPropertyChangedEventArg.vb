' Carries the details of one property change on a layout object: the property's name, the object
' that changed, and its value before and after, all fixed once at construction.
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes

Namespace Events
    Public Class LayoutObjectPropertyChangedEventArg

        Public ReadOnly Property PropertyName As String
        Public ReadOnly Property Source As ILayoutObject
        Public ReadOnly Property OldValue As Object
        Public ReadOnly Property NewValue As Object

        Public Sub New(propName As String, source As ILayoutObject, oldValue As Object, newValue As Object)
            Me.Source = source
            Me.OldValue = oldValue
            Me.NewValue = newValue
            Me.PropertyName = propName
        End Sub
    End Class

  
End Namespace
