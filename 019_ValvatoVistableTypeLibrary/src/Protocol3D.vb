''' <summary>
''' Separator strings for messages, flags and points in a text protocol.
''' </summary>
Public NotInheritable Class Protocol3D
    Public Const MSG_SEP As String = vbFormFeed
    Public Const FLAG_SEP As String = vbVerticalTab
    Public Const POINT_SEP As String = "#"

End Class
