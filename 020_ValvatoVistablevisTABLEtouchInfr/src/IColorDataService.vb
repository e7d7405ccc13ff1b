''' <summary>
''' Shows colour selection from an integer colour and applies an integer colour.
''' </summary>
Public Interface IColorDataService
    Sub Apply(color As Integer)
    Sub Show(initialColor As Integer)

End Interface
