Public Class IntensityBaseUnitEnum
    ''' <summary>
    ''' The values are explicit, so reordering members keeps each stored integer.
    ''' </summary>
    Public Enum IntensityBaseUnit As Integer
        Transport = 0
        Mass = 1
        Volume = 2
        ''' <summary>
        ''' No unit given (0, Transport), as an import starts before it reads one.
        ''' </summary>
        NA = Transport
        ''' <summary>
        ''' Transports per day, the default of a production program.
        ''' </summary>
        PerDay = Transport
        Weight = Mass
    End Enum
End Class
