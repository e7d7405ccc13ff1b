''' <summary>
'''  Anzeige der Warnung und Abfrage, wenn man bestimmte Funktionen aus der Lizenz heraus nutzen will
''' </summary>
''' <remarks></remarks>
Public Interface ILicUseRestrictionDataService
    ''' <summary>
    ''' Anzeige einer LicenesRestriction auf Bedarf
    ''' </summary>
    ''' <param name="useCase">
    ''' Spezifikation welche Zeile und welche Sprache gewählt werden soll
    ''' </param>
    ''' <returns>
    ''' Nullable(of Boolean) 
    '''       - null    --> Die includeLicenseRestriction Property des useCases im Setting ist false und es wurde kein Diaolog angezeigt
    '''       - true    --> ja per dialog bestätigt
    '''       - false   --> nein per dialog bestätigt 
    ''' </returns>
    ''' <remarks></remarks>
    Function Show(useCase As Integer) As Nullable(Of Boolean)
End Interface
