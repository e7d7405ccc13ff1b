''' <summary>
''' Conversion between millimetres and Visio's internal units (inches).
''' </summary>
Public NotInheritable Class Units

    Private Sub New()
    End Sub

    ''' <summary>The drawing's scale: internal units per unit of the template (1:1).</summary>
    Public Const InternalScale As Double = 1

    ''' <summary>Inches to millimetres (1 inch = 25.4 mm).</summary>
    Public Shared Function InchToMm(value As Double) As Double
        Return value * 25.4
    End Function

    ''' <summary>Internal units (inches, at the scale <see cref="InternalScale"/>) to millimetres.</summary>
    Public Shared Function InternalToMm(value As Double) As Double
        Return InchToMm(value) * InternalScale
    End Function

    ''' <summary>Millimetres to internal units.</summary>
    Public Shared Function MmToInternal(value As Double) As Double
        Return value / 25.4 / InternalScale
    End Function

End Class
