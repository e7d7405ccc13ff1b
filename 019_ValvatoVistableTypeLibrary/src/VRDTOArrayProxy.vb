''' <summary>
''' Serializable carrier of a position and a 3D size in millimeters; the parameterless constructor
''' leaves both properties unset.
''' </summary>
<Serializable()>
Public Class VRDTOArrayProxy
    Public Sub New(positionMillimeters As Position, sizeMillimeters As Cartesian3Dimension)
        Me.PositionMillimeters = positionMillimeters
        Me.SizeMillimeters = sizeMillimeters

    End Sub

    Public Sub New()

    End Sub
    Property PositionMillimeters() As Position
    Property SizeMillimeters() As Cartesian3Dimension
End Class
