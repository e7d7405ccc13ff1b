''' <summary>
''' Umrechnung zwischen Millimetern und Visios internen Einheiten (Zoll).
''' </summary>
Public NotInheritable Class Units

    Private Sub New()
    End Sub

    ''' <summary>Maßstab der Zeichnung: interne Einheiten je Einheit der Vorlage (1:1).</summary>
    Public Const InternalScale As Double = 1

    ''' <summary>Zoll in Millimeter (1 Zoll = 25,4 mm).</summary>
    Public Shared Function InchToMm(value As Double) As Double
        Return value * 25.4
    End Function

    ''' <summary>Interne Einheiten (Zoll, im Maßstab <see cref="InternalScale"/>) in Millimeter.</summary>
    Public Shared Function InternalToMm(value As Double) As Double
        Return InchToMm(value) * InternalScale
    End Function

    ''' <summary>Millimeter in interne Einheiten.</summary>
    Public Shared Function MmToInternal(value As Double) As Double
        Return value / 25.4 / InternalScale
    End Function

End Class
