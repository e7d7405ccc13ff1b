''' <summary>
''' Holds shared helpers only; the private constructor prevents instances.
''' </summary>
Public NotInheritable Class Math

    Private Sub New()

    End Sub

#Region "math high level"
    ''' <summary>converts given value into degree</summary>
    ''' <param name="value">value in radiant</param>
    ''' <returns>value in degree</returns>
    Public Shared Function DegreesFromRad(value As Double) As Double
        ' For example, PI gives 180 and PI/2 gives 90.
        Return value * 180 / System.Math.PI
    End Function
    ''' <summary>converts given value into rad</summary>
    ''' <param name="value">value in degree</param>
    ''' <returns>value in radiant</returns>
    Public Shared Function RadFromDegrees(value As Double) As Double
        ' For example, 90 gives PI/2 (about 1.5708).
        Return value * System.Math.PI / 180
    End Function

#End Region

End Class
