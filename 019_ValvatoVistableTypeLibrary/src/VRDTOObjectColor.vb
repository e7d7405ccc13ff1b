<Serializable>
Public Class VRDTOObjectColor

    Public Property ObjectId As Guid
    ''' <summary>
    ''' Color format is [on/off]RGB, where on/off is alpha value of the color (on - low transparency, off - high transparency) and RGB is red, green and blue color values
    ''' represented in range value of [0-255]. So for example white is represented as "onFFFFFF" and full transparent light blue value is "off3EC7F2"
    ''' </summary>
    Public Property Color As String

    ''' <summary>
    ''' The string is stored unchanged; nothing in this class parses it or checks the on/off prefix.
    ''' </summary>
    Public Sub New(objectId As Guid, color As String)
        Me.ObjectId = objectId
        Me.Color = color
    End Sub

    Public Sub New()
    End Sub

End Class
