''' <summary>
''' Identifies by Guid the object that should be deselected.
''' </summary>
<Serializable>
Public Class VRDTOObjectDeselect

    Public Property ObjectId As Guid

    Public Sub New(objectId As Guid)
        Me.ObjectId = objectId
    End Sub

    Public Sub New()
    End Sub

End Class
