''' <summary>
''' Turns shadow display on or off for the object with this Guid.
''' </summary>
<Serializable>
Public Class VRDTOObjectShadowVisibility

    Public Property ObjectId as Guid
    Public Property IsShadowVisible as Boolean

    Public Sub New(objectId As Guid, isShadowVisible As Boolean)
        Me.ObjectId = objectId
        Me.IsShadowVisible = isShadowVisible
    End Sub

    Public Sub New()
    End Sub

End Class
