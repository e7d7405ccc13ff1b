
Public Interface IArrayDataService

    ''' <summary>
    ''' Daten-Abholung aus die Intrastruktur (Visio)
    ''' </summary>
    ''' <returns>Settingsobjekt fürs Model (handhabung von Selektionszahl etc.)</returns>
    Function GetData() As IArraySettings

    ''' <summary>
    ''' Apply, Preview and Preview3d all take IArraySettings, so one settings object can be
    ''' previewed and then applied unchanged.
    ''' </summary>
    Sub Apply(value As IArraySettings)

    ''' <summary>
    ''' Klick auf Werte Vorschau-Button
    ''' </summary>
    Sub Preview(value As IArraySettings)

    ''' <summary>
    ''' Löschen der Vorschau als Visio-Shapes (aus Layoutpage)
    ''' </summary>
    Sub ClearPreview()

    ''' <summary>
    ''' Vorschau der Box in 3D
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Sub Preview3d(value As IArraySettings)

    ''' <summary>
    ''' Vorschau der Box löschen
    ''' </summary>
    ''' <remarks></remarks>
    Sub ResetPreview3d()

    ''' <summary>
    ''' Kopierte Viewprtelemente einstellen und zurück auf die letze Darstellung (ohne cropping) springen 
    ''' </summary>
    Sub Init()

    ''' <summary>
    ''' Kopierte Viewprtelemente einstellen und zurück auf die letze Darstellung (ohne cropping) springen 
    ''' </summary>
    Sub Finish()

    ''' <summary>
    ''' Separate from Finish, ClearPreview and ResetPreview3d. None of them is declared to call it.
    ''' </summary>
    Sub DisposeInternalData()
End Interface
