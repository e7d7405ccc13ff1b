''' <summary>
''' Serializable pick message whose ObjectId is Nullable, so it may carry no Guid at all.
''' </summary>
<Serializable()>
Public Class VRDTORevObjectPick
    Public Sub New(objectId As System.Nullable(Of Guid))
        Me.ObjectId = objectId
    End Sub

    Public Sub New()

    End Sub
    Property ObjectId() As System.Nullable(Of Guid)
End Class
