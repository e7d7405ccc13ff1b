''' <summary>
''' Groups the Compass enum: four corner positions plus the centre.
''' </summary>
Public NotInheritable Class ReferencePoint

    Public Enum Compass
        TopLeft
        TopRight
        BottomLeft
        BottomRight
        Center
    End Enum
End Class
