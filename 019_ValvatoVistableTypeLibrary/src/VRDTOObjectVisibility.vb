<Serializable()>
Public Class VRDTOObjectVisibility
    ''' <summary>
    ''' Addresses one object by Guid, and IsVisible carries the requested state for that object.
    ''' </summary>
    Public Sub New(objectId As Guid, isVisible As Boolean)
        Me.ObjectId = objectId
        Me.IsVisible = isVisible
    End Sub

    Public Sub New()

    End Sub

    Property ObjectId() As Guid
    ''' <summary>
    ''' This shall set the object to invisible
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property IsVisible() As Boolean
End Class
