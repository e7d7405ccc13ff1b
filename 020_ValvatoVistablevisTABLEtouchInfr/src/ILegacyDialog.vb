''' <summary>
''' Schließen der FehlerDialoge in Excel-VBA reicht nicht um den Fehler zu bereinigen, da wenn der Dialog nicht geschlossen wird, dass Problem weiter besteht
''' </summary>
Public Interface ILegacyDialog
    Sub Show()
    Sub Close()
    ''' <summary>
    ''' A function, not a property, so callers can check whether Close is still needed.
    ''' </summary>
    Function IsVisible() As Boolean
End Interface
