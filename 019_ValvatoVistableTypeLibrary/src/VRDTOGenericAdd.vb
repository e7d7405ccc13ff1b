''' <summary>
''' Bundles layout objects to be added, plus temporary file assets keyed by object; the one-object
''' constructor wraps it in a new list, the list constructor keeps the caller's list itself, and the
''' parameterless one leaves Source Nothing.
''' </summary>
<Serializable()>
Public Class VRDTOGenericAdd

    Sub New(src As Valvato.Vistable.TypeLibrary.LayoutObjectTypes.ILayoutObject)
        MyBase.New()
        Me.Source = New List(Of LayoutObjectTypes.ILayoutObject)
        Me.Source.Add(src)

    End Sub
    Sub New(list As List(Of LayoutObjectTypes.ILayoutObject))
        MyBase.New()
        Me.Source = list
    End Sub

    Sub New()
        MyBase.New()
    End Sub

    Property Source As List(Of LayoutObjectTypes.ILayoutObject)
    Property TemporaryFileAssets As New Dictionary(Of Valvato.Vistable.TypeLibrary.LayoutObjectTypes.ILayoutObject, Valvato.Vistable.TypeLibrary.Primitives.IFileAsset)
End Class
