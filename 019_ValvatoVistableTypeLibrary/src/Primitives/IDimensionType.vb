Namespace Primitives
    Public Interface IDimensionType

        ''' <summary>
        ''' Rotation angle to the vertical (in degrees)
        ''' </summary>
        ''' <remarks></remarks>
        Property Angle As Double

        ''' <summary>
        ''' Width and Length are Integers, while zHeight and Area are Decimal.
        ''' </summary>
        Property Width As Integer
        Property Length As Integer
        Property zHeight As Decimal
        ReadOnly Property Area As Decimal
        Property IsAreaLocked As Boolean

    End Interface
End Namespace
