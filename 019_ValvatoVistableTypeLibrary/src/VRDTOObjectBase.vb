''' <summary>
''' There is no constructor, so ObjectId starts as Guid.Empty and PositionMillimeters as Nothing
''' until set.
''' </summary>
<Serializable>
Public Class VRDTOObjectBase

    ''' <summary>
    ''' We want to pass the object ID from the client application. So we can create an instance of the object in the client application
    ''' in case it doesn't exist yet.
    ''' </summary>
    Public Property ObjectId As Guid

    Public Property PositionMillimeters As Position

    ''' <summary>
    ''' Rotation around the Z axis. Values from 0 to 359.99999 degrees.
    ''' </summary>
    Public Property RotationZDegrees As Single

    ''' <summary>
    ''' Display label of the primitive
    ''' </summary>
    Public Property Label As String

    ''' <summary>
    ''' Width, Length and Height hold X, Y and Z. It is a structure, so change it by assigning a new
    ''' value.
    ''' </summary>
    Public Property SizeMillimeters() As Cartesian3Dimension

    Public Property IsVisible as Boolean
    Public Property LayerName As String

End Class
