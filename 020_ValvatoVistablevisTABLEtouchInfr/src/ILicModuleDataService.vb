''' <summary>
''' Anzeige der Moduldefinitionseinstellung
''' </summary>
''' <remarks></remarks>
Public Interface ILicModuleDataService

    ''' <summary>
    ''' Returns a 16-bit integer rather than a Boolean, so a result can carry more than two
    ''' outcomes.
    ''' </summary>
    Function Show(firstLabel As String, secondLabel As String) As Int16

End Interface
