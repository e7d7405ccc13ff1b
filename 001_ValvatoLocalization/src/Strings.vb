''' <summary>
'''   Stark typisierte Ressourcenklasse für die gemeinsamen Texte (Ressource Valvato.Localization.Strings).
''' </summary>
Public Class Strings

    ''' <summary>
    ''' Holds the ResourceManager once the ResourceManager property has first created it; every text
    ''' property reads through that property, never this field.
    ''' </summary>
    Private Shared resourceMan As Global.System.Resources.ResourceManager

    ''' <summary>
    ''' With a Friend constructor, code outside this assembly cannot create instances, and each
    ''' member below is Shared anyway.
    ''' </summary>
    Friend Sub New()
    End Sub

    Public Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            ' The manager is built on first use for the base name "Valvato.Localization.Strings"
            ' in this class's own assembly, and reused afterwards; the base name must match the
            ' embedded resource or each lookup finds nothing.
            If resourceMan Is Nothing Then resourceMan = New Global.System.Resources.ResourceManager("Valvato.Localization.Strings", GetType(Strings).Assembly)
            Return resourceMan
        End Get
    End Property

    ''' <summary>
    ''' Shared by all text properties: when it is Nothing, GetString looks up by the thread's
    ''' current UI culture, so setting it switches every text at once for the whole process.
    ''' </summary>
    Public Shared Property Culture() As Global.System.Globalization.CultureInfo

    Public Shared ReadOnly Property year() As String
        Get
            ' Each property passes its key as a literal string, so a renamed resource entry needs
            ' the literal changed too; GetString returns Nothing when neither the culture nor its
            ' fallbacks hold the key.
            Return ResourceManager.GetString("year", Culture)
        End Get
    End Property

    ''' <summary>
    ''' The area-type texts follow the same pattern, one property per area type, each key equal to
    ''' the property's name.
    ''' </summary>
    Public Shared ReadOnly Property ValvatoFloorSpaceFootPrintAreaTypeUnbestimmt() As String
        Get
            Return ResourceManager.GetString("ValvatoFloorSpaceFootPrintAreaTypeUnbestimmt", Culture)
        End Get
    End Property

    Public Shared ReadOnly Property ValvatoFloorSpaceFootPrintAreaTypeFertigung() As String
        Get
            Return ResourceManager.GetString("ValvatoFloorSpaceFootPrintAreaTypeFertigung", Culture)
        End Get
    End Property

    Public Shared ReadOnly Property ValvatoFloorSpaceFootPrintAreaTypeMontage() As String
        Get
            Return ResourceManager.GetString("ValvatoFloorSpaceFootPrintAreaTypeMontage", Culture)
        End Get
    End Property

    Public Shared ReadOnly Property ValvatoFloorSpaceFootPrintAreaTypeLager() As String
        Get
            Return ResourceManager.GetString("ValvatoFloorSpaceFootPrintAreaTypeLager", Culture)
        End Get
    End Property

    Public Shared ReadOnly Property ValvatoFloorSpaceFootPrintAreaTypeTransport() As String
        Get
            Return ResourceManager.GetString("ValvatoFloorSpaceFootPrintAreaTypeTransport", Culture)
        End Get
    End Property

    Public Shared ReadOnly Property ValvatoFloorSpaceFootPrintAreaTypeVerwaltung() As String
        Get
            Return ResourceManager.GetString("ValvatoFloorSpaceFootPrintAreaTypeVerwaltung", Culture)
        End Get
    End Property

    Public Shared ReadOnly Property ValvatoFloorSpaceFootPrintAreaTypeNeben() As String
        Get
            Return ResourceManager.GetString("ValvatoFloorSpaceFootPrintAreaTypeNeben", Culture)
        End Get
    End Property

    Public Shared ReadOnly Property ValvatoFloorSpaceFootPrintAreaTypeFrei() As String
        Get
            Return ResourceManager.GetString("ValvatoFloorSpaceFootPrintAreaTypeFrei", Culture)
        End Get
    End Property

End Class
