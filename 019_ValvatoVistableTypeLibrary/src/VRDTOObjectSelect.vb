''' <summary>
''' Selects the object with this Guid and carries a colour string for its bounding box.
''' </summary>
<Serializable>
Public Class VRDTOObjectSelect

    Public Property ObjectId As Guid
    Public Property BBoxColorRgb As String

    Public Sub New(objectId As Guid, bBoxColorRgb As String)
        Me.ObjectId = objectId
        Me.BBoxColorRgb = bBoxColorRgb
    End Sub

    Public Sub New()
    End Sub

End Class
