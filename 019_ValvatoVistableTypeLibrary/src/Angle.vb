''' <summary>
''' Holds an angle as a Decimal in radians, with implicit conversions to and from Decimal and an
''' addition operator; the degree helpers go through Double and Math.PI.
''' </summary>
Public Structure Angle
    Private _angle As Decimal

    Public Sub New(valueInRadians As Decimal)
        _angle = valueInRadians
    End Sub


#Region " Operators "
    Public Shared Operator +(angle1 As Angle, angle2 As Angle) As Angle
        Dim result As New Angle
        result._angle = angle1._angle + angle2._angle
        Return result
    End Operator
#End Region

#Region " Conversions "
    Public Shared Widening Operator CType(d As Decimal) As Angle
        Dim result As New Angle
        result._angle = d
        Return result
    End Operator

    Public Shared Widening Operator CType(a As Angle) As Decimal
        Return a._angle
    End Operator

#End Region

    Public Overrides Function ToString() As String
        Return Me._angle.ToString
    End Function


    Public Function ToDegrees() As Double
        Return Me._angle * 180 / Math.PI
    End Function

    Public Sub SetDegrees(value As Double)
        Me._angle = value * Math.PI / 180
    End Sub

    ''' <summary>
    ''' Reads the stored number as degrees and overwrites it with radians, e.g. 180 becomes about
    ''' 3.14159; a second call converts the result again.
    ''' </summary>
    Public Sub ConvertFromDegreesToRad()
        Me.SetDegrees(Me._angle)
    End Sub

End Structure
