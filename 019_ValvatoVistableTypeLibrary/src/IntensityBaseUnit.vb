Public Class IntensityBaseUnitEnum
    ''' <summary>
    ''' The values are explicit, so reordering members keeps each stored integer.
    ''' </summary>
    Public Enum IntensityBaseUnit As Integer
        Transport = 0
        Mass = 1
        Volume = 2
    End Enum
End Class
