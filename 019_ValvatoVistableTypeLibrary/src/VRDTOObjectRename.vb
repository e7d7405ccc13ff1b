''' <summary>
''' Gives the object with this Guid a new display label.
''' </summary>
<Serializable>
Public Class VRDTOObjectRename

    Public Property ObjectId As Guid
    Public Property Label As String

    Public Sub New(objectId As Guid, label As String)
        Me.ObjectId = objectId
        Me.Label = label
    End Sub

    Public Sub New()
    End Sub

End Class
