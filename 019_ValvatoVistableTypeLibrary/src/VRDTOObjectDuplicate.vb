Imports System.Drawing

<Serializable>
Public Class VRDTOObjectDuplicate

    ''' <summary>
    ''' The sender supplies both ids, and this class creates no new Guid.
    ''' </summary>
    Public Property ObjectId As Guid
    Public Property DuplicateObjectId As Guid
    ''' <summary>
    ''' New label of duplicated primitive
    ''' </summary>
    Public Property Label As String
    ''' <summary>
    ''' Position relative to the duplicated object
    ''' </summary>
    Public Property PositionMillimeters As Point

    ''' <summary>
    ''' System.Drawing.Point holds integer X and Y only, so the offset is in whole millimetres with
    ''' no Z.
    ''' </summary>
    Public Sub New(objectId As Guid, duplicateObjectId As Guid, label As String, positionMillimeters As Point)
        Me.ObjectId = objectId
        Me.DuplicateObjectId = duplicateObjectId
        Me.Label = label
        Me.PositionMillimeters = positionMillimeters
    End Sub

    Public Sub New()
    End Sub

End Class
