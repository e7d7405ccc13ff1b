Namespace TagTerms
    
    '''<summary>
    '''  Eine stark typisierte Ressourcenklasse zum Suchen von lokalisierten Zeichenfolgen usw.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Class TagTerms
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  Gibt die zwischengespeicherte ResourceManager-Instanz zurück, die von dieser Klasse verwendet wird.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Valvato.Localization.TagTerms", GetType(TagTerms).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Überschreibt die CurrentUICulture-Eigenschaft des aktuellen Threads für alle
        '''  Ressourcenzuordnungen, die diese stark typisierte Ressourcenklasse verwenden.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Abgrenzung ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Abgrenzung() As String
            Get
                Return ResourceManager.GetString("Abgrenzung", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Abkanten ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Abkanten() As String
            Get
                Return ResourceManager.GetString("Abkanten", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Ablage ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Ablage() As String
            Get
                Return ResourceManager.GetString("Ablage", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Ablageplatte ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Ablageplatte() As String
            Get
                Return ResourceManager.GetString("Ablageplatte", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Abschluss ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Abschluss() As String
            Get
                Return ResourceManager.GetString("Abschluss", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Absetzmulde ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Absetzmulde() As String
            Get
                Return ResourceManager.GetString("Absetzmulde", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Absteckstangen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Absteckstangen() As String
            Get
                Return ResourceManager.GetString("Absteckstangen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die abwärts ähnelt.
        '''</summary>
        Public Shared ReadOnly Property abwärts() As String
            Get
                Return ResourceManager.GetString("abwärts", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Abzweig ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Abzweig() As String
            Get
                Return ResourceManager.GetString("Abzweig", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Achtung ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Achtung() As String
            Get
                Return ResourceManager.GetString("Achtung", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die allgemein ähnelt.
        '''</summary>
        Public Shared ReadOnly Property allgemein() As String
            Get
                Return ResourceManager.GetString("allgemein", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Aluminium ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Aluminium() As String
            Get
                Return ResourceManager.GetString("Aluminium", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die am ähnelt.
        '''</summary>
        Public Shared ReadOnly Property am() As String
            Get
                Return ResourceManager.GetString("am", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Anbau ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Anbau() As String
            Get
                Return ResourceManager.GetString("Anbau", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Anbauregal ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Anbauregal() As String
            Get
                Return ResourceManager.GetString("Anbauregal", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Anfahrschutz ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Anfahrschutz() As String
            Get
                Return ResourceManager.GetString("Anfahrschutz", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Arbeitsbereich ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Arbeitsbereich() As String
            Get
                Return ResourceManager.GetString("Arbeitsbereich", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Arbeitsplatte ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Arbeitsplatte() As String
            Get
                Return ResourceManager.GetString("Arbeitsplatte", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Arbeitsplatz ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Arbeitsplatz() As String
            Get
                Return ResourceManager.GetString("Arbeitsplatz", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Arbeitsplatzkonfiguration ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Arbeitsplatzkonfiguration() As String
            Get
                Return ResourceManager.GetString("Arbeitsplatzkonfiguration", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Arbeitsplatzsystem ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Arbeitsplatzsystem() As String
            Get
                Return ResourceManager.GetString("Arbeitsplatzsystem", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Arbeitsraum ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Arbeitsraum() As String
            Get
                Return ResourceManager.GetString("Arbeitsraum", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Arbeitsschrank ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Arbeitsschrank() As String
            Get
                Return ResourceManager.GetString("Arbeitsschrank", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Arbeitssessel ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Arbeitssessel() As String
            Get
                Return ResourceManager.GetString("Arbeitssessel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Arbeitstisch ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Arbeitstisch() As String
            Get
                Return ResourceManager.GetString("Arbeitstisch", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Arbeitszone ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Arbeitszone() As String
            Get
                Return ResourceManager.GetString("Arbeitszone", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Aufstaenderung ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Aufstaenderung() As String
            Get
                Return ResourceManager.GetString("Aufstaenderung", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Aufständerung ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Aufständerung() As String
            Get
                Return ResourceManager.GetString("Aufständerung", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Aufstieg ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Aufstieg() As String
            Get
                Return ResourceManager.GetString("Aufstieg", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die aufwärts ähnelt.
        '''</summary>
        Public Shared ReadOnly Property aufwärts() As String
            Get
                Return ResourceManager.GetString("aufwärts", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Auslegerkran ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Auslegerkran() As String
            Get
                Return ResourceManager.GetString("Auslegerkran", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Ausrichtung ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Ausrichtung() As String
            Get
                Return ResourceManager.GetString("Ausrichtung", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Automatikmodul ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Automatikmodul() As String
            Get
                Return ResourceManager.GetString("Automatikmodul", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die automatisch ähnelt.
        '''</summary>
        Public Shared ReadOnly Property automatisch() As String
            Get
                Return ResourceManager.GetString("automatisch", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Babyzelle ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Babyzelle() As String
            Get
                Return ResourceManager.GetString("Babyzelle", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Bagger ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Bagger() As String
            Get
                Return ResourceManager.GetString("Bagger", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Bahn ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Bahn() As String
            Get
                Return ResourceManager.GetString("Bahn", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Bahnkran ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Bahnkran() As String
            Get
                Return ResourceManager.GetString("Bahnkran", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Bahnübergang ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Bahnübergang() As String
            Get
                Return ResourceManager.GetString("Bahnübergang", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Band ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Band() As String
            Get
                Return ResourceManager.GetString("Band", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Bandförderer ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Bandförderer() As String
            Get
                Return ResourceManager.GetString("Bandförderer", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Bandsäge ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Bandsäge() As String
            Get
                Return ResourceManager.GetString("Bandsäge", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Bandschleifmaschine ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Bandschleifmaschine() As String
            Get
                Return ResourceManager.GetString("Bandschleifmaschine", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Bandstahlhocker ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Bandstahlhocker() As String
            Get
                Return ResourceManager.GetString("Bandstahlhocker", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Beamer ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Beamer() As String
            Get
                Return ResourceManager.GetString("Beamer", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Bearbeitung ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Bearbeitung() As String
            Get
                Return ResourceManager.GetString("Bearbeitung", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Bearbeitungszentrum ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Bearbeitungszentrum() As String
            Get
                Return ResourceManager.GetString("Bearbeitungszentrum", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Bediensäule ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Bediensäule() As String
            Get
                Return ResourceManager.GetString("Bediensäule", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Behälter ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Behälter() As String
            Get
                Return ResourceManager.GetString("Behälter", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Behinderte ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Behinderte() As String
            Get
                Return ResourceManager.GetString("Behinderte", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die beidseitig ähnelt.
        '''</summary>
        Public Shared ReadOnly Property beidseitig() As String
            Get
                Return ResourceManager.GetString("beidseitig", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Beleuchtung ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Beleuchtung() As String
            Get
                Return ResourceManager.GetString("Beleuchtung", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Bereitstellung ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Bereitstellung() As String
            Get
                Return ResourceManager.GetString("Bereitstellung", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Beschriftung ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Beschriftung() As String
            Get
                Return ResourceManager.GetString("Beschriftung", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Besucherstuhl ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Besucherstuhl() As String
            Get
                Return ResourceManager.GetString("Besucherstuhl", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Beton ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Beton() As String
            Get
                Return ResourceManager.GetString("Beton", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Biegen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Biegen() As String
            Get
                Return ResourceManager.GetString("Biegen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Bildschirm ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Bildschirm() As String
            Get
                Return ResourceManager.GetString("Bildschirm", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die blau ähnelt.
        '''</summary>
        Public Shared ReadOnly Property blau() As String
            Get
                Return ResourceManager.GetString("blau", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Blech ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Blech() As String
            Get
                Return ResourceManager.GetString("Blech", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Bleche ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Bleche() As String
            Get
                Return ResourceManager.GetString("Bleche", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Bockkran ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Bockkran() As String
            Get
                Return ResourceManager.GetString("Bockkran", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Bodenroller ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Bodenroller() As String
            Get
                Return ResourceManager.GetString("Bodenroller", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Bohren ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Bohren() As String
            Get
                Return ResourceManager.GetString("Bohren", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die BohrFräsmaschine ähnelt.
        '''</summary>
        Public Shared ReadOnly Property BohrFräsmaschine() As String
            Get
                Return ResourceManager.GetString("BohrFräsmaschine", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Bohrmaschine ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Bohrmaschine() As String
            Get
                Return ResourceManager.GetString("Bohrmaschine", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Brandmelder ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Brandmelder() As String
            Get
                Return ResourceManager.GetString("Brandmelder", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Brandmeldetelefon ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Brandmeldetelefon() As String
            Get
                Return ResourceManager.GetString("Brandmeldetelefon", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die breit ähnelt.
        '''</summary>
        Public Shared ReadOnly Property breit() As String
            Get
                Return ResourceManager.GetString("breit", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Brenn ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Brenn() As String
            Get
                Return ResourceManager.GetString("Brenn", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Brennen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Brennen() As String
            Get
                Return ResourceManager.GetString("Brennen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Brennofen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Brennofen() As String
            Get
                Return ResourceManager.GetString("Brennofen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Brennschneiden ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Brennschneiden() As String
            Get
                Return ResourceManager.GetString("Brennschneiden", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Brennschneidmaschine ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Brennschneidmaschine() As String
            Get
                Return ResourceManager.GetString("Brennschneidmaschine", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Brettschichtträger ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Brettschichtträger() As String
            Get
                Return ResourceManager.GetString("Brettschichtträger", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Brettträger ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Brettträger() As String
            Get
                Return ResourceManager.GetString("Brettträger", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Brückenkran ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Brückenkran() As String
            Get
                Return ResourceManager.GetString("Brückenkran", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die bTM ähnelt.
        '''</summary>
        Public Shared ReadOnly Property bTM() As String
            Get
                Return ResourceManager.GetString("bTM", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Büro ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Büro() As String
            Get
                Return ResourceManager.GetString("Büro", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Bürodekoration ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Bürodekoration() As String
            Get
                Return ResourceManager.GetString("Bürodekoration", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Bushaltestelle ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Bushaltestelle() As String
            Get
                Return ResourceManager.GetString("Bushaltestelle", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Chassies ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Chassies() As String
            Get
                Return ResourceManager.GetString("Chassies", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die CNCFräsmaschine ähnelt.
        '''</summary>
        Public Shared ReadOnly Property CNCFräsmaschine() As String
            Get
                Return ResourceManager.GetString("CNCFräsmaschine", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die CNCUniversalDrehmaschine ähnelt.
        '''</summary>
        Public Shared ReadOnly Property CNCUniversalDrehmaschine() As String
            Get
                Return ResourceManager.GetString("CNCUniversalDrehmaschine", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die CNCWälzfräsmaschine ähnelt.
        '''</summary>
        Public Shared ReadOnly Property CNCWälzfräsmaschine() As String
            Get
                Return ResourceManager.GetString("CNCWälzfräsmaschine", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die CO2Laserschneidanlage ähnelt.
        '''</summary>
        Public Shared ReadOnly Property CO2Laserschneidanlage() As String
            Get
                Return ResourceManager.GetString("CO2Laserschneidanlage", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Coil ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Coil() As String
            Get
                Return ResourceManager.GetString("Coil", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Coillager ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Coillager() As String
            Get
                Return ResourceManager.GetString("Coillager", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Computertisch ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Computertisch() As String
            Get
                Return ResourceManager.GetString("Computertisch", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Container ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Container() As String
            Get
                Return ResourceManager.GetString("Container", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Dach ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Dach() As String
            Get
                Return ResourceManager.GetString("Dach", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Dachkonstruktion ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Dachkonstruktion() As String
            Get
                Return ResourceManager.GetString("Dachkonstruktion", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Datenanschluss ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Datenanschluss() As String
            Get
                Return ResourceManager.GetString("Datenanschluss", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Decke ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Decke() As String
            Get
                Return ResourceManager.GetString("Decke", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Deckel ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Deckel() As String
            Get
                Return ResourceManager.GetString("Deckel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Deckenleuchte ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Deckenleuchte() As String
            Get
                Return ResourceManager.GetString("Deckenleuchte", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die DieselTreibgasstapler ähnelt.
        '''</summary>
        Public Shared ReadOnly Property DieselTreibgasstapler() As String
            Get
                Return ResourceManager.GetString("DieselTreibgasstapler", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Doppelkopf ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Doppelkopf() As String
            Get
                Return ResourceManager.GetString("Doppelkopf", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die doppelt ähnelt.
        '''</summary>
        Public Shared ReadOnly Property doppelt() As String
            Get
                Return ResourceManager.GetString("doppelt", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Doppeltür ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Doppeltür() As String
            Get
                Return ResourceManager.GetString("Doppeltür", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Drechselmaschine ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Drechselmaschine() As String
            Get
                Return ResourceManager.GetString("Drechselmaschine", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Drehautomat ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Drehautomat() As String
            Get
                Return ResourceManager.GetString("Drehautomat", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Drehautomaten ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Drehautomaten() As String
            Get
                Return ResourceManager.GetString("Drehautomaten", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Drehbühne ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Drehbühne() As String
            Get
                Return ResourceManager.GetString("Drehbühne", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Drehen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Drehen() As String
            Get
                Return ResourceManager.GetString("Drehen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Drehkran ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Drehkran() As String
            Get
                Return ResourceManager.GetString("Drehkran", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Drehmaschine ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Drehmaschine() As String
            Get
                Return ResourceManager.GetString("Drehmaschine", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die drei ähnelt.
        '''</summary>
        Public Shared ReadOnly Property drei() As String
            Get
                Return ResourceManager.GetString("drei", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die dreibeinig ähnelt.
        '''</summary>
        Public Shared ReadOnly Property dreibeinig() As String
            Get
                Return ResourceManager.GetString("dreibeinig", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Dreieck ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Dreieck() As String
            Get
                Return ResourceManager.GetString("Dreieck", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die dreifach ähnelt.
        '''</summary>
        Public Shared ReadOnly Property dreifach() As String
            Get
                Return ResourceManager.GetString("dreifach", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Dreifachmast ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Dreifachmast() As String
            Get
                Return ResourceManager.GetString("Dreifachmast", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die dreirädrig ähnelt.
        '''</summary>
        Public Shared ReadOnly Property dreirädrig() As String
            Get
                Return ResourceManager.GetString("dreirädrig", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Drucker ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Drucker() As String
            Get
                Return ResourceManager.GetString("Drucker", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Druckluftanschluss ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Druckluftanschluss() As String
            Get
                Return ResourceManager.GetString("Druckluftanschluss", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Durchlaufregal ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Durchlaufregal() As String
            Get
                Return ResourceManager.GetString("Durchlaufregal", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Eck ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Eck() As String
            Get
                Return ResourceManager.GetString("Eck", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Ecktür ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Ecktür() As String
            Get
                Return ResourceManager.GetString("Ecktür", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die EHB ähnelt.
        '''</summary>
        Public Shared ReadOnly Property EHB() As String
            Get
                Return ResourceManager.GetString("EHB", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Einbahnstrasse ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Einbahnstrasse() As String
            Get
                Return ResourceManager.GetString("Einbahnstrasse", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Einfachmast ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Einfachmast() As String
            Get
                Return ResourceManager.GetString("Einfachmast", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Eingabegerät ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Eingabegerät() As String
            Get
                Return ResourceManager.GetString("Eingabegerät", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Einrichtungsverkehr ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Einrichtungsverkehr() As String
            Get
                Return ResourceManager.GetString("Einrichtungsverkehr", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die einseitig ähnelt.
        '''</summary>
        Public Shared ReadOnly Property einseitig() As String
            Get
                Return ResourceManager.GetString("einseitig", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Einsenkpresse ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Einsenkpresse() As String
            Get
                Return ResourceManager.GetString("Einsenkpresse", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die einzeln ähnelt.
        '''</summary>
        Public Shared ReadOnly Property einzeln() As String
            Get
                Return ResourceManager.GetString("einzeln", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Elektroanschluss ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Elektroanschluss() As String
            Get
                Return ResourceManager.GetString("Elektroanschluss", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die ElektroDeichselGabelhubwagen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property ElektroDeichselGabelhubwagen() As String
            Get
                Return ResourceManager.GetString("ElektroDeichselGabelhubwagen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die ElektroDreiradGabelstapler ähnelt.
        '''</summary>
        Public Shared ReadOnly Property ElektroDreiradGabelstapler() As String
            Get
                Return ResourceManager.GetString("ElektroDreiradGabelstapler", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Elektrohängebahn ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Elektrohängebahn() As String
            Get
                Return ResourceManager.GetString("Elektrohängebahn", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die ElektroHochhubKommissionierer ähnelt.
        '''</summary>
        Public Shared ReadOnly Property ElektroHochhubKommissionierer() As String
            Get
                Return ResourceManager.GetString("ElektroHochhubKommissionierer", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die ElektroMittelhubKommissionierer ähnelt.
        '''</summary>
        Public Shared ReadOnly Property ElektroMittelhubKommissionierer() As String
            Get
                Return ResourceManager.GetString("ElektroMittelhubKommissionierer", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Elektronik ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Elektronik() As String
            Get
                Return ResourceManager.GetString("Elektronik", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Elektroschrank ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Elektroschrank() As String
            Get
                Return ResourceManager.GetString("Elektroschrank", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die ElektroSchubmaststapler ähnelt.
        '''</summary>
        Public Shared ReadOnly Property ElektroSchubmaststapler() As String
            Get
                Return ResourceManager.GetString("ElektroSchubmaststapler", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Endanschlag ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Endanschlag() As String
            Get
                Return ResourceManager.GetString("Endanschlag", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Ende ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Ende() As String
            Get
                Return ResourceManager.GetString("Ende", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Endstück ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Endstück() As String
            Get
                Return ResourceManager.GetString("Endstück", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Energieleiste ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Energieleiste() As String
            Get
                Return ResourceManager.GetString("Energieleiste", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Energieversorgung ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Energieversorgung() As String
            Get
                Return ResourceManager.GetString("Energieversorgung", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die er ähnelt.
        '''</summary>
        Public Shared ReadOnly Property er() As String
            Get
                Return ResourceManager.GetString("er", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Erhitzen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Erhitzen() As String
            Get
                Return ResourceManager.GetString("Erhitzen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Erodieren ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Erodieren() As String
            Get
                Return ResourceManager.GetString("Erodieren", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Erodiermaschine ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Erodiermaschine() As String
            Get
                Return ResourceManager.GetString("Erodiermaschine", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Erste ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Erste() As String
            Get
                Return ResourceManager.GetString("Erste", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Etagenwagen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Etagenwagen() As String
            Get
                Return ResourceManager.GetString("Etagenwagen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die etc ähnelt.
        '''</summary>
        Public Shared ReadOnly Property etc() As String
            Get
                Return ResourceManager.GetString("etc", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Europalette ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Europalette() As String
            Get
                Return ResourceManager.GetString("Europalette", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Eurotauschpalette ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Eurotauschpalette() As String
            Get
                Return ResourceManager.GetString("Eurotauschpalette", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Fachbodenregal ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Fachbodenregal() As String
            Get
                Return ResourceManager.GetString("Fachbodenregal", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Fachbodenregalanbau ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Fachbodenregalanbau() As String
            Get
                Return ResourceManager.GetString("Fachbodenregalanbau", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Fachteiler ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Fachteiler() As String
            Get
                Return ResourceManager.GetString("Fachteiler", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Fachtragwerk ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Fachtragwerk() As String
            Get
                Return ResourceManager.GetString("Fachtragwerk", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Fachtrennblech ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Fachtrennblech() As String
            Get
                Return ResourceManager.GetString("Fachtrennblech", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Fachwerkträger ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Fachwerkträger() As String
            Get
                Return ResourceManager.GetString("Fachwerkträger", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die fahrbar ähnelt.
        '''</summary>
        Public Shared ReadOnly Property fahrbar() As String
            Get
                Return ResourceManager.GetString("fahrbar", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Fass ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Fass() As String
            Get
                Return ResourceManager.GetString("Fass", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Fenster ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Fenster() As String
            Get
                Return ResourceManager.GetString("Fenster", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Fertigungsmaschine ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Fertigungsmaschine() As String
            Get
                Return ResourceManager.GetString("Fertigungsmaschine", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Fertigungszentrum ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Fertigungszentrum() As String
            Get
                Return ResourceManager.GetString("Fertigungszentrum", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Feuerleiter ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Feuerleiter() As String
            Get
                Return ResourceManager.GetString("Feuerleiter", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Feuerlöscher ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Feuerlöscher() As String
            Get
                Return ResourceManager.GetString("Feuerlöscher", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Filter ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Filter() As String
            Get
                Return ResourceManager.GetString("Filter", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die flach ähnelt.
        '''</summary>
        Public Shared ReadOnly Property flach() As String
            Get
                Return ResourceManager.GetString("flach", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Flachdach ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Flachdach() As String
            Get
                Return ResourceManager.GetString("Flachdach", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Flachdachträger ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Flachdachträger() As String
            Get
                Return ResourceManager.GetString("Flachdachträger", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Fläche ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Fläche() As String
            Get
                Return ResourceManager.GetString("Fläche", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Flachschleifmaschine ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Flachschleifmaschine() As String
            Get
                Return ResourceManager.GetString("Flachschleifmaschine", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Flagge ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Flagge() As String
            Get
                Return ResourceManager.GetString("Flagge", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Fluchtleiter ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Fluchtleiter() As String
            Get
                Return ResourceManager.GetString("Fluchtleiter", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Flügel ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Flügel() As String
            Get
                Return ResourceManager.GetString("Flügel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Folie ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Folie() As String
            Get
                Return ResourceManager.GetString("Folie", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Förderband ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Förderband() As String
            Get
                Return ResourceManager.GetString("Förderband", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Fräsen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Fräsen() As String
            Get
                Return ResourceManager.GetString("Fräsen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Fräsmaschine ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Fräsmaschine() As String
            Get
                Return ResourceManager.GetString("Fräsmaschine", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Frau ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Frau() As String
            Get
                Return ResourceManager.GetString("Frau", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Frontstapler ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Frontstapler() As String
            Get
                Return ResourceManager.GetString("Frontstapler", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Frühling ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Frühling() As String
            Get
                Return ResourceManager.GetString("Frühling", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Fundament ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Fundament() As String
            Get
                Return ResourceManager.GetString("Fundament", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die fünfachsige ähnelt.
        '''</summary>
        Public Shared ReadOnly Property fünfachsige() As String
            Get
                Return ResourceManager.GetString("fünfachsige", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die fünftürig ähnelt.
        '''</summary>
        Public Shared ReadOnly Property fünftürig() As String
            Get
                Return ResourceManager.GetString("fünftürig", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die für ähnelt.
        '''</summary>
        Public Shared ReadOnly Property für() As String
            Get
                Return ResourceManager.GetString("für", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Fuss ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Fuss() As String
            Get
                Return ResourceManager.GetString("Fuss", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Fussplatte ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Fussplatte() As String
            Get
                Return ResourceManager.GetString("Fussplatte", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Gebäude ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Gebäude() As String
            Get
                Return ResourceManager.GetString("Gebäude", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Gebäudeausrüstung ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Gebäudeausrüstung() As String
            Get
                Return ResourceManager.GetString("Gebäudeausrüstung", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Gehäuse ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Gehäuse() As String
            Get
                Return ResourceManager.GetString("Gehäuse", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die gelb ähnelt.
        '''</summary>
        Public Shared ReadOnly Property gelb() As String
            Get
                Return ResourceManager.GetString("gelb", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die geneigt ähnelt.
        '''</summary>
        Public Shared ReadOnly Property geneigt() As String
            Get
                Return ResourceManager.GetString("geneigt", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Gerade ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Gerade() As String
            Get
                Return ResourceManager.GetString("Gerade", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Gestell ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Gestell() As String
            Get
                Return ResourceManager.GetString("Gestell", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Gitterbox ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Gitterbox() As String
            Get
                Return ResourceManager.GetString("Gitterbox", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Gitterboxpalette ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Gitterboxpalette() As String
            Get
                Return ResourceManager.GetString("Gitterboxpalette", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Gitterrost ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Gitterrost() As String
            Get
                Return ResourceManager.GetString("Gitterrost", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Glaswand ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Glaswand() As String
            Get
                Return ResourceManager.GetString("Glaswand", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Granulat ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Granulat() As String
            Get
                Return ResourceManager.GetString("Granulat", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die grau ähnelt.
        '''</summary>
        Public Shared ReadOnly Property grau() As String
            Get
                Return ResourceManager.GetString("grau", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Greif ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Greif() As String
            Get
                Return ResourceManager.GetString("Greif", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Greifbehälter ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Greifbehälter() As String
            Get
                Return ResourceManager.GetString("Greifbehälter", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Greifbereich ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Greifbereich() As String
            Get
                Return ResourceManager.GetString("Greifbereich", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Griffbehälter ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Griffbehälter() As String
            Get
                Return ResourceManager.GetString("Griffbehälter", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Griffroller ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Griffroller() As String
            Get
                Return ResourceManager.GetString("Griffroller", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die gross ähnelt.
        '''</summary>
        Public Shared ReadOnly Property gross() As String
            Get
                Return ResourceManager.GetString("gross", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Grossfachregal ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Grossfachregal() As String
            Get
                Return ResourceManager.GetString("Grossfachregal", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Grossfachregalanbau ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Grossfachregalanbau() As String
            Get
                Return ResourceManager.GetString("Grossfachregalanbau", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Grossformat ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Grossformat() As String
            Get
                Return ResourceManager.GetString("Grossformat", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die grün ähnelt.
        '''</summary>
        Public Shared ReadOnly Property grün() As String
            Get
                Return ResourceManager.GetString("grün", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Grundbaustein ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Grundbaustein() As String
            Get
                Return ResourceManager.GetString("Grundbaustein", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Grundmodul ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Grundmodul() As String
            Get
                Return ResourceManager.GetString("Grundmodul", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Halbportalkran ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Halbportalkran() As String
            Get
                Return ResourceManager.GetString("Halbportalkran", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Hallenkran ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Hallenkran() As String
            Get
                Return ResourceManager.GetString("Hallenkran", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Hallenstütze ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Hallenstütze() As String
            Get
                Return ResourceManager.GetString("Hallenstütze", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Halteverbot ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Halteverbot() As String
            Get
                Return ResourceManager.GetString("Halteverbot", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Handarbeitsplatz ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Handarbeitsplatz() As String
            Get
                Return ResourceManager.GetString("Handarbeitsplatz", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Handgabelhubwagen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Handgabelhubwagen() As String
            Get
                Return ResourceManager.GetString("Handgabelhubwagen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Handhabegerät ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Handhabegerät() As String
            Get
                Return ResourceManager.GetString("Handhabegerät", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Handhaben ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Handhaben() As String
            Get
                Return ResourceManager.GetString("Handhaben", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Hängebahnwagen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Hängebahnwagen() As String
            Get
                Return ResourceManager.GetString("Hängebahnwagen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Haspel ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Haspel() As String
            Get
                Return ResourceManager.GetString("Haspel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Hauptbedienstelle ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Hauptbedienstelle() As String
            Get
                Return ResourceManager.GetString("Hauptbedienstelle", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Hausmüll ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Hausmüll() As String
            Get
                Return ResourceManager.GetString("Hausmüll", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Herbst ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Herbst() As String
            Get
                Return ResourceManager.GetString("Herbst", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Hilfe ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Hilfe() As String
            Get
                Return ResourceManager.GetString("Hilfe", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die hoch ähnelt.
        '''</summary>
        Public Shared ReadOnly Property hoch() As String
            Get
                Return ResourceManager.GetString("hoch", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Hochregallager ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Hochregallager() As String
            Get
                Return ResourceManager.GetString("Hochregallager", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die hohe ähnelt.
        '''</summary>
        Public Shared ReadOnly Property hohe() As String
            Get
                Return ResourceManager.GetString("hohe", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Holz ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Holz() As String
            Get
                Return ResourceManager.GetString("Holz", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Holzbearbeitung ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Holzbearbeitung() As String
            Get
                Return ResourceManager.GetString("Holzbearbeitung", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Honen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Honen() As String
            Get
                Return ResourceManager.GetString("Honen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Horizontaldrehmaschine ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Horizontaldrehmaschine() As String
            Get
                Return ResourceManager.GetString("Horizontaldrehmaschine", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Hubbühne ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Hubbühne() As String
            Get
                Return ResourceManager.GetString("Hubbühne", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Hubwagen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Hubwagen() As String
            Get
                Return ResourceManager.GetString("Hubwagen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Hydraulikpresse ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Hydraulikpresse() As String
            Get
                Return ResourceManager.GetString("Hydraulikpresse", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Industriemischer ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Industriemischer() As String
            Get
                Return ResourceManager.GetString("Industriemischer", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die IndustriePaternoster ähnelt.
        '''</summary>
        Public Shared ReadOnly Property IndustriePaternoster() As String
            Get
                Return ResourceManager.GetString("IndustriePaternoster", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Industrierost ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Industrierost() As String
            Get
                Return ResourceManager.GetString("Industrierost", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Industriewagen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Industriewagen() As String
            Get
                Return ResourceManager.GetString("Industriewagen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Informationsverarbeitung ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Informationsverarbeitung() As String
            Get
                Return ResourceManager.GetString("Informationsverarbeitung", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die informieren ähnelt.
        '''</summary>
        Public Shared ReadOnly Property informieren() As String
            Get
                Return ResourceManager.GetString("informieren", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Infotafel ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Infotafel() As String
            Get
                Return ResourceManager.GetString("Infotafel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Kabeltrommel ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Kabeltrommel() As String
            Get
                Return ResourceManager.GetString("Kabeltrommel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Karton ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Karton() As String
            Get
                Return ResourceManager.GetString("Karton", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Kartonablage ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Kartonablage() As String
            Get
                Return ResourceManager.GetString("Kartonablage", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Kippsystem ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Kippsystem() As String
            Get
                Return ResourceManager.GetString("Kippsystem", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Kistenhubgerät ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Kistenhubgerät() As String
            Get
                Return ResourceManager.GetString("Kistenhubgerät", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Kleiderständer ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Kleiderständer() As String
            Get
                Return ResourceManager.GetString("Kleiderständer", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die klein ähnelt.
        '''</summary>
        Public Shared ReadOnly Property klein() As String
            Get
                Return ResourceManager.GetString("klein", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Kleinformat ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Kleinformat() As String
            Get
                Return ResourceManager.GetString("Kleinformat", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Kleinladungsträger ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Kleinladungsträger() As String
            Get
                Return ResourceManager.GetString("Kleinladungsträger", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Kleinroboter ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Kleinroboter() As String
            Get
                Return ResourceManager.GetString("Kleinroboter", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Kleinwagen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Kleinwagen() As String
            Get
                Return ResourceManager.GetString("Kleinwagen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die KLT ähnelt.
        '''</summary>
        Public Shared ReadOnly Property KLT() As String
            Get
                Return ResourceManager.GetString("KLT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die komplett ähnelt.
        '''</summary>
        Public Shared ReadOnly Property komplett() As String
            Get
                Return ResourceManager.GetString("komplett", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Konferenztisch ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Konferenztisch() As String
            Get
                Return ResourceManager.GetString("Konferenztisch", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Konsolroboter ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Konsolroboter() As String
            Get
                Return ResourceManager.GetString("Konsolroboter", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Konzeptplanung ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Konzeptplanung() As String
            Get
                Return ResourceManager.GetString("Konzeptplanung", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Kopierer ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Kopierer() As String
            Get
                Return ResourceManager.GetString("Kopierer", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Kragarmregal ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Kragarmregal() As String
            Get
                Return ResourceManager.GetString("Kragarmregal", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Kran ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Kran() As String
            Get
                Return ResourceManager.GetString("Kran", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Krane ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Krane() As String
            Get
                Return ResourceManager.GetString("Krane", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Kranmulde ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Kranmulde() As String
            Get
                Return ResourceManager.GetString("Kranmulde", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Kreis ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Kreis() As String
            Get
                Return ResourceManager.GetString("Kreis", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Kreissäge ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Kreissäge() As String
            Get
                Return ResourceManager.GetString("Kreissäge", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Kreuz ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Kreuz() As String
            Get
                Return ResourceManager.GetString("Kreuz", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Kreuzung ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Kreuzung() As String
            Get
                Return ResourceManager.GetString("Kreuzung", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Kugelförderer ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Kugelförderer() As String
            Get
                Return ResourceManager.GetString("Kugelförderer", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Kugeltisch ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Kugeltisch() As String
            Get
                Return ResourceManager.GetString("Kugeltisch", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Kühlen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Kühlen() As String
            Get
                Return ResourceManager.GetString("Kühlen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Kühlmittelbehälter ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Kühlmittelbehälter() As String
            Get
                Return ResourceManager.GetString("Kühlmittelbehälter", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Kunststoff ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Kunststoff() As String
            Get
                Return ResourceManager.GetString("Kunststoff", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Kupplung ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Kupplung() As String
            Get
                Return ResourceManager.GetString("Kupplung", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Kurve ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Kurve() As String
            Get
                Return ResourceManager.GetString("Kurve", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Ladefläche ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Ladefläche() As String
            Get
                Return ResourceManager.GetString("Ladefläche", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Lager ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Lager() As String
            Get
                Return ResourceManager.GetString("Lager", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Lagern ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Lagern() As String
            Get
                Return ResourceManager.GetString("Lagern", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Lamelle ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Lamelle() As String
            Get
                Return ResourceManager.GetString("Lamelle", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Lamellen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Lamellen() As String
            Get
                Return ResourceManager.GetString("Lamellen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Lamellenvorhang ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Lamellenvorhang() As String
            Get
                Return ResourceManager.GetString("Lamellenvorhang", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die längs ähnelt.
        '''</summary>
        Public Shared ReadOnly Property längs() As String
            Get
                Return ResourceManager.GetString("längs", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Laserschneidanlage ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Laserschneidanlage() As String
            Get
                Return ResourceManager.GetString("Laserschneidanlage", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die LaserSchneiden ähnelt.
        '''</summary>
        Public Shared ReadOnly Property LaserSchneiden() As String
            Get
                Return ResourceManager.GetString("LaserSchneiden", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Laubbaum ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Laubbaum() As String
            Get
                Return ResourceManager.GetString("Laubbaum", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Laufkatze ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Laufkatze() As String
            Get
                Return ResourceManager.GetString("Laufkatze", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Laufleiste ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Laufleiste() As String
            Get
                Return ResourceManager.GetString("Laufleiste", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die leer ähnelt.
        '''</summary>
        Public Shared ReadOnly Property leer() As String
            Get
                Return ResourceManager.GetString("leer", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Leiter ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Leiter() As String
            Get
                Return ResourceManager.GetString("Leiter", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die lichtgrau ähnelt.
        '''</summary>
        Public Shared ReadOnly Property lichtgrau() As String
            Get
                Return ResourceManager.GetString("lichtgrau", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Lichtschranke ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Lichtschranke() As String
            Get
                Return ResourceManager.GetString("Lichtschranke", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die liegend ähnelt.
        '''</summary>
        Public Shared ReadOnly Property liegend() As String
            Get
                Return ResourceManager.GetString("liegend", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Lineartransfereinheit ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Lineartransfereinheit() As String
            Get
                Return ResourceManager.GetString("Lineartransfereinheit", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Lineartransport ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Lineartransport() As String
            Get
                Return ResourceManager.GetString("Lineartransport", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Linie ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Linie() As String
            Get
                Return ResourceManager.GetString("Linie", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die links ähnelt.
        '''</summary>
        Public Shared ReadOnly Property links() As String
            Get
                Return ResourceManager.GetString("links", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Lkw ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Lkw() As String
            Get
                Return ResourceManager.GetString("Lkw", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Lokomotive ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Lokomotive() As String
            Get
                Return ResourceManager.GetString("Lokomotive", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Löschmittel ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Löschmittel() As String
            Get
                Return ResourceManager.GetString("Löschmittel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Löschschlauch ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Löschschlauch() As String
            Get
                Return ResourceManager.GetString("Löschschlauch", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Löschschlauchtrommel ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Löschschlauchtrommel() As String
            Get
                Return ResourceManager.GetString("Löschschlauchtrommel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Löten ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Löten() As String
            Get
                Return ResourceManager.GetString("Löten", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Mann ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Mann() As String
            Get
                Return ResourceManager.GetString("Mann", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die männlich ähnelt.
        '''</summary>
        Public Shared ReadOnly Property männlich() As String
            Get
                Return ResourceManager.GetString("männlich", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Markieren ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Markieren() As String
            Get
                Return ResourceManager.GetString("Markieren", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Markierportal ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Markierportal() As String
            Get
                Return ResourceManager.GetString("Markierportal", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Markierung ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Markierung() As String
            Get
                Return ResourceManager.GetString("Markierung", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Maschine ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Maschine() As String
            Get
                Return ResourceManager.GetString("Maschine", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Maschinenpodest ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Maschinenpodest() As String
            Get
                Return ResourceManager.GetString("Maschinenpodest", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die massiv ähnelt.
        '''</summary>
        Public Shared ReadOnly Property massiv() As String
            Get
                Return ResourceManager.GetString("massiv", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Materialbereitstellschiene ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Materialbereitstellschiene() As String
            Get
                Return ResourceManager.GetString("Materialbereitstellschiene", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Materialbereitstellungswagen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Materialbereitstellungswagen() As String
            Get
                Return ResourceManager.GetString("Materialbereitstellungswagen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Materialebene ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Materialebene() As String
            Get
                Return ResourceManager.GetString("Materialebene", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Materialwagen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Materialwagen() As String
            Get
                Return ResourceManager.GetString("Materialwagen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Medienanschluss ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Medienanschluss() As String
            Get
                Return ResourceManager.GetString("Medienanschluss", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Medizinische ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Medizinische() As String
            Get
                Return ResourceManager.GetString("Medizinische", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Mehrzweckleiste ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Mehrzweckleiste() As String
            Get
                Return ResourceManager.GetString("Mehrzweckleiste", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Messen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Messen() As String
            Get
                Return ResourceManager.GetString("Messen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Messstation ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Messstation() As String
            Get
                Return ResourceManager.GetString("Messstation", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Messzelle ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Messzelle() As String
            Get
                Return ResourceManager.GetString("Messzelle", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Metallschrank ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Metallschrank() As String
            Get
                Return ResourceManager.GetString("Metallschrank", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die mit ähnelt.
        '''</summary>
        Public Shared ReadOnly Property mit() As String
            Get
                Return ResourceManager.GetString("mit", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die mitte ähnelt.
        '''</summary>
        Public Shared ReadOnly Property mitte() As String
            Get
                Return ResourceManager.GetString("mitte", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Mittelformat ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Mittelformat() As String
            Get
                Return ResourceManager.GetString("Mittelformat", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die mittlere ähnelt.
        '''</summary>
        Public Shared ReadOnly Property mittlere() As String
            Get
                Return ResourceManager.GetString("mittlere", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die mobiles ähnelt.
        '''</summary>
        Public Shared ReadOnly Property mobiles() As String
            Get
                Return ResourceManager.GetString("mobiles", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Modul ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Modul() As String
            Get
                Return ResourceManager.GetString("Modul", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Modulares ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Modulares() As String
            Get
                Return ResourceManager.GetString("Modulares", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Monitorhalter ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Monitorhalter() As String
            Get
                Return ResourceManager.GetString("Monitorhalter", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Montage ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Montage() As String
            Get
                Return ResourceManager.GetString("Montage", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Montagearbeitsplatzfuss ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Montagearbeitsplatzfuss() As String
            Get
                Return ResourceManager.GetString("Montagearbeitsplatzfuss", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Montagearbeitsplatzgestell ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Montagearbeitsplatzgestell() As String
            Get
                Return ResourceManager.GetString("Montagearbeitsplatzgestell", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Montageplatz ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Montageplatz() As String
            Get
                Return ResourceManager.GetString("Montageplatz", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die MontageStation ähnelt.
        '''</summary>
        Public Shared ReadOnly Property MontageStation() As String
            Get
                Return ResourceManager.GetString("MontageStation", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Montagesystem ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Montagesystem() As String
            Get
                Return ResourceManager.GetString("Montagesystem", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Montagetisch ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Montagetisch() As String
            Get
                Return ResourceManager.GetString("Montagetisch", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Mülltonne ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Mülltonne() As String
            Get
                Return ResourceManager.GetString("Mülltonne", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die NCWälzfräsmaschine ähnelt.
        '''</summary>
        Public Shared ReadOnly Property NCWälzfräsmaschine() As String
            Get
                Return ResourceManager.GetString("NCWälzfräsmaschine", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Nebenbedienstelle ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Nebenbedienstelle() As String
            Get
                Return ResourceManager.GetString("Nebenbedienstelle", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die niedrig ähnelt.
        '''</summary>
        Public Shared ReadOnly Property niedrig() As String
            Get
                Return ResourceManager.GetString("niedrig", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Nordpfeil ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Nordpfeil() As String
            Get
                Return ResourceManager.GetString("Nordpfeil", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Notausgang ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Notausgang() As String
            Get
                Return ResourceManager.GetString("Notausgang", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Notausstieg ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Notausstieg() As String
            Get
                Return ResourceManager.GetString("Notausstieg", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die oben ähnelt.
        '''</summary>
        Public Shared ReadOnly Property oben() As String
            Get
                Return ResourceManager.GetString("oben", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Oberflächenveredelung ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Oberflächenveredelung() As String
            Get
                Return ResourceManager.GetString("Oberflächenveredelung", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die ohne ähnelt.
        '''</summary>
        Public Shared ReadOnly Property ohne() As String
            Get
                Return ResourceManager.GetString("ohne", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die OverheadProjektor ähnelt.
        '''</summary>
        Public Shared ReadOnly Property OverheadProjektor() As String
            Get
                Return ResourceManager.GetString("OverheadProjektor", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Palettenfahrgestell ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Palettenfahrgestell() As String
            Get
                Return ResourceManager.GetString("Palettenfahrgestell", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Palettenübergabe ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Palettenübergabe() As String
            Get
                Return ResourceManager.GetString("Palettenübergabe", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Palettenwagen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Palettenwagen() As String
            Get
                Return ResourceManager.GetString("Palettenwagen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Palettierer ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Palettierer() As String
            Get
                Return ResourceManager.GetString("Palettierer", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Palettierroboter ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Palettierroboter() As String
            Get
                Return ResourceManager.GetString("Palettierroboter", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Papier ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Papier() As String
            Get
                Return ResourceManager.GetString("Papier", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Parkbank ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Parkbank() As String
            Get
                Return ResourceManager.GetString("Parkbank", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Parkbucht ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Parkbucht() As String
            Get
                Return ResourceManager.GetString("Parkbucht", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Parkverbot ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Parkverbot() As String
            Get
                Return ResourceManager.GetString("Parkverbot", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die PCMonitor ähnelt.
        '''</summary>
        Public Shared ReadOnly Property PCMonitor() As String
            Get
                Return ResourceManager.GetString("PCMonitor", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die PCStation ähnelt.
        '''</summary>
        Public Shared ReadOnly Property PCStation() As String
            Get
                Return ResourceManager.GetString("PCStation", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Personal ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Personal() As String
            Get
                Return ResourceManager.GetString("Personal", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Perzentil ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Perzentil() As String
            Get
                Return ResourceManager.GetString("Perzentil", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Pfeil ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Pfeil() As String
            Get
                Return ResourceManager.GetString("Pfeil", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Pflanze ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Pflanze() As String
            Get
                Return ResourceManager.GetString("Pflanze", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Pinnwand ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Pinnwand() As String
            Get
                Return ResourceManager.GetString("Pinnwand", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die PkV ähnelt.
        '''</summary>
        Public Shared ReadOnly Property PkV() As String
            Get
                Return ResourceManager.GetString("PkV", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Planierraupe ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Planierraupe() As String
            Get
                Return ResourceManager.GetString("Planierraupe", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Plastik ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Plastik() As String
            Get
                Return ResourceManager.GetString("Plastik", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Plattenlager ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Plattenlager() As String
            Get
                Return ResourceManager.GetString("Plattenlager", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Plattenständer ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Plattenständer() As String
            Get
                Return ResourceManager.GetString("Plattenständer", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Plattenwagen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Plattenwagen() As String
            Get
                Return ResourceManager.GetString("Plattenwagen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Plattform ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Plattform() As String
            Get
                Return ResourceManager.GetString("Plattform", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Plattformaufstieg ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Plattformaufstieg() As String
            Get
                Return ResourceManager.GetString("Plattformaufstieg", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Plattformen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Plattformen() As String
            Get
                Return ResourceManager.GetString("Plattformen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die PnV ähnelt.
        '''</summary>
        Public Shared ReadOnly Property PnV() As String
            Get
                Return ResourceManager.GetString("PnV", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Polygon ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Polygon() As String
            Get
                Return ResourceManager.GetString("Polygon", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Portal ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Portal() As String
            Get
                Return ResourceManager.GetString("Portal", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Portalfräsmaschine ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Portalfräsmaschine() As String
            Get
                Return ResourceManager.GetString("Portalfräsmaschine", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Portalkran ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Portalkran() As String
            Get
                Return ResourceManager.GetString("Portalkran", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Portalmitte ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Portalmitte() As String
            Get
                Return ResourceManager.GetString("Portalmitte", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Portalseite ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Portalseite() As String
            Get
                Return ResourceManager.GetString("Portalseite", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Posterwand ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Posterwand() As String
            Get
                Return ResourceManager.GetString("Posterwand", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Presse ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Presse() As String
            Get
                Return ResourceManager.GetString("Presse", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Pressen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Pressen() As String
            Get
                Return ResourceManager.GetString("Pressen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Pressenverketter ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Pressenverketter() As String
            Get
                Return ResourceManager.GetString("Pressenverketter", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Prisma ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Prisma() As String
            Get
                Return ResourceManager.GetString("Prisma", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Produktionspult ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Produktionspult() As String
            Get
                Return ResourceManager.GetString("Produktionspult", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Profil ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Profil() As String
            Get
                Return ResourceManager.GetString("Profil", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Projektor ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Projektor() As String
            Get
                Return ResourceManager.GetString("Projektor", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Pufferbahn ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Pufferbahn() As String
            Get
                Return ResourceManager.GetString("Pufferbahn", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Putz ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Putz() As String
            Get
                Return ResourceManager.GetString("Putz", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Quelle ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Quelle() As String
            Get
                Return ResourceManager.GetString("Quelle", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die quer ähnelt.
        '''</summary>
        Public Shared ReadOnly Property quer() As String
            Get
                Return ResourceManager.GetString("quer", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Querbalken ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Querbalken() As String
            Get
                Return ResourceManager.GetString("Querbalken", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Rammschutz ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Rammschutz() As String
            Get
                Return ResourceManager.GetString("Rammschutz", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Rammschutzbügel ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Rammschutzbügel() As String
            Get
                Return ResourceManager.GetString("Rammschutzbügel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Rammschutzpoller ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Rammschutzpoller() As String
            Get
                Return ResourceManager.GetString("Rammschutzpoller", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Rampe ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Rampe() As String
            Get
                Return ResourceManager.GetString("Rampe", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die räumen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property räumen() As String
            Get
                Return ResourceManager.GetString("räumen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Rechteck ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Rechteck() As String
            Get
                Return ResourceManager.GetString("Rechteck", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die rechteckig ähnelt.
        '''</summary>
        Public Shared ReadOnly Property rechteckig() As String
            Get
                Return ResourceManager.GetString("rechteckig", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die rechts ähnelt.
        '''</summary>
        Public Shared ReadOnly Property rechts() As String
            Get
                Return ResourceManager.GetString("rechts", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die rechtwinklig ähnelt.
        '''</summary>
        Public Shared ReadOnly Property rechtwinklig() As String
            Get
                Return ResourceManager.GetString("rechtwinklig", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Regal ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Regal() As String
            Get
                Return ResourceManager.GetString("Regal", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Reinigung ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Reinigung() As String
            Get
                Return ResourceManager.GetString("Reinigung", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Reinigungsmodul ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Reinigungsmodul() As String
            Get
                Return ResourceManager.GetString("Reinigungsmodul", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Rettungsweg ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Rettungsweg() As String
            Get
                Return ResourceManager.GetString("Rettungsweg", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Richtmaschine ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Richtmaschine() As String
            Get
                Return ResourceManager.GetString("Richtmaschine", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Richtungsangabe ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Richtungsangabe() As String
            Get
                Return ResourceManager.GetString("Richtungsangabe", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Roboter ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Roboter() As String
            Get
                Return ResourceManager.GetString("Roboter", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Rohr ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Rohr() As String
            Get
                Return ResourceManager.GetString("Rohr", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Rohrmaterial ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Rohrmaterial() As String
            Get
                Return ResourceManager.GetString("Rohrmaterial", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Rohrpaket ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Rohrpaket() As String
            Get
                Return ResourceManager.GetString("Rohrpaket", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die rollbar ähnelt.
        '''</summary>
        Public Shared ReadOnly Property rollbar() As String
            Get
                Return ResourceManager.GetString("rollbar", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Röllchenbahn ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Röllchenbahn() As String
            Get
                Return ResourceManager.GetString("Röllchenbahn", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Röllchenförderer ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Röllchenförderer() As String
            Get
                Return ResourceManager.GetString("Röllchenförderer", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Rollcontainer ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Rollcontainer() As String
            Get
                Return ResourceManager.GetString("Rollcontainer", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Rollenachse ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Rollenachse() As String
            Get
                Return ResourceManager.GetString("Rollenachse", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Rollenbahn ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Rollenbahn() As String
            Get
                Return ResourceManager.GetString("Rollenbahn", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Rollenförderer ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Rollenförderer() As String
            Get
                Return ResourceManager.GetString("Rollenförderer", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Rollwagen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Rollwagen() As String
            Get
                Return ResourceManager.GetString("Rollwagen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die rot ähnelt.
        '''</summary>
        Public Shared ReadOnly Property rot() As String
            Get
                Return ResourceManager.GetString("rot", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die rund ähnelt.
        '''</summary>
        Public Shared ReadOnly Property rund() As String
            Get
                Return ResourceManager.GetString("rund", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Rundfenster ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Rundfenster() As String
            Get
                Return ResourceManager.GetString("Rundfenster", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Rundschleifen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Rundschleifen() As String
            Get
                Return ResourceManager.GetString("Rundschleifen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Rundschleifmaschine ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Rundschleifmaschine() As String
            Get
                Return ResourceManager.GetString("Rundschleifmaschine", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Rundtaktmaschine ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Rundtaktmaschine() As String
            Get
                Return ResourceManager.GetString("Rundtaktmaschine", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Rundtisch ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Rundtisch() As String
            Get
                Return ResourceManager.GetString("Rundtisch", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Rüsten ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Rüsten() As String
            Get
                Return ResourceManager.GetString("Rüsten", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Rüstplatz ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Rüstplatz() As String
            Get
                Return ResourceManager.GetString("Rüstplatz", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Rüstwagen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Rüstwagen() As String
            Get
                Return ResourceManager.GetString("Rüstwagen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die SAbstand ähnelt.
        '''</summary>
        Public Shared ReadOnly Property SAbstand() As String
            Get
                Return ResourceManager.GetString("SAbstand", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Sackkarre ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Sackkarre() As String
            Get
                Return ResourceManager.GetString("Sackkarre", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Säge ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Säge() As String
            Get
                Return ResourceManager.GetString("Säge", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Sägen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Sägen() As String
            Get
                Return ResourceManager.GetString("Sägen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Sammelplatz ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Sammelplatz() As String
            Get
                Return ResourceManager.GetString("Sammelplatz", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Sammelrack ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Sammelrack() As String
            Get
                Return ResourceManager.GetString("Sammelrack", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Sanitär ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Sanitär() As String
            Get
                Return ResourceManager.GetString("Sanitär", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Säule ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Säule() As String
            Get
                Return ResourceManager.GetString("Säule", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Säulenbohrmaschine ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Säulenbohrmaschine() As String
            Get
                Return ResourceManager.GetString("Säulenbohrmaschine", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Schäferkiste ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Schäferkiste() As String
            Get
                Return ResourceManager.GetString("Schäferkiste", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Schalter ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Schalter() As String
            Get
                Return ResourceManager.GetString("Schalter", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Schaltschrank ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Schaltschrank() As String
            Get
                Return ResourceManager.GetString("Schaltschrank", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Scherenhubbühne ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Scherenhubbühne() As String
            Get
                Return ResourceManager.GetString("Scherenhubbühne", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Schiebetor ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Schiebetor() As String
            Get
                Return ResourceManager.GetString("Schiebetor", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Schiene ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Schiene() As String
            Get
                Return ResourceManager.GetString("Schiene", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Schienenfahrzeug ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Schienenfahrzeug() As String
            Get
                Return ResourceManager.GetString("Schienenfahrzeug", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Schienentransportwagen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Schienentransportwagen() As String
            Get
                Return ResourceManager.GetString("Schienentransportwagen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Schiff ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Schiff() As String
            Get
                Return ResourceManager.GetString("Schiff", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Schiffbau ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Schiffbau() As String
            Get
                Return ResourceManager.GetString("Schiffbau", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Schlagschere ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Schlagschere() As String
            Get
                Return ResourceManager.GetString("Schlagschere", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Schleifbock ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Schleifbock() As String
            Get
                Return ResourceManager.GetString("Schleifbock", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Schleifen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Schleifen() As String
            Get
                Return ResourceManager.GetString("Schleifen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Schleifmaschine ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Schleifmaschine() As String
            Get
                Return ResourceManager.GetString("Schleifmaschine", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Schlepper ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Schlepper() As String
            Get
                Return ResourceManager.GetString("Schlepper", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Schlitzen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Schlitzen() As String
            Get
                Return ResourceManager.GetString("Schlitzen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Schlitzplatte ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Schlitzplatte() As String
            Get
                Return ResourceManager.GetString("Schlitzplatte", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die schmal ähnelt.
        '''</summary>
        Public Shared ReadOnly Property schmal() As String
            Get
                Return ResourceManager.GetString("schmal", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Schneiden ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Schneiden() As String
            Get
                Return ResourceManager.GetString("Schneiden", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Schornstein ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Schornstein() As String
            Get
                Return ResourceManager.GetString("Schornstein", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die schräg ähnelt.
        '''</summary>
        Public Shared ReadOnly Property schräg() As String
            Get
                Return ResourceManager.GetString("schräg", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Schrägbodenregal ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Schrägbodenregal() As String
            Get
                Return ResourceManager.GetString("Schrägbodenregal", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Schräge ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Schräge() As String
            Get
                Return ResourceManager.GetString("Schräge", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Schranke ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Schranke() As String
            Get
                Return ResourceManager.GetString("Schranke", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Schraubregal ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Schraubregal() As String
            Get
                Return ResourceManager.GetString("Schraubregal", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Schreibtisch ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Schreibtisch() As String
            Get
                Return ResourceManager.GetString("Schreibtisch", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Schubfach ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Schubfach() As String
            Get
                Return ResourceManager.GetString("Schubfach", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Schubkarre ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Schubkarre() As String
            Get
                Return ResourceManager.GetString("Schubkarre", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Schultisch ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Schultisch() As String
            Get
                Return ResourceManager.GetString("Schultisch", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Schutz ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Schutz() As String
            Get
                Return ResourceManager.GetString("Schutz", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die schwarz ähnelt.
        '''</summary>
        Public Shared ReadOnly Property schwarz() As String
            Get
                Return ResourceManager.GetString("schwarz", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Schweissen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Schweissen() As String
            Get
                Return ResourceManager.GetString("Schweissen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Schweisstisch ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Schweisstisch() As String
            Get
                Return ResourceManager.GetString("Schweisstisch", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Schwenkbereich ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Schwenkbereich() As String
            Get
                Return ResourceManager.GetString("Schwenkbereich", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die schwer ähnelt.
        '''</summary>
        Public Shared ReadOnly Property schwer() As String
            Get
                Return ResourceManager.GetString("schwer", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Schwerlast ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Schwerlast() As String
            Get
                Return ResourceManager.GetString("Schwerlast", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Schwerlastregal ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Schwerlastregal() As String
            Get
                Return ResourceManager.GetString("Schwerlastregal", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Schwerlaststapler ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Schwerlaststapler() As String
            Get
                Return ResourceManager.GetString("Schwerlaststapler", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die sechsachs ähnelt.
        '''</summary>
        Public Shared ReadOnly Property sechsachs() As String
            Get
                Return ResourceManager.GetString("sechsachs", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die sechsseitiges ähnelt.
        '''</summary>
        Public Shared ReadOnly Property sechsseitiges() As String
            Get
                Return ResourceManager.GetString("sechsseitiges", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Senke ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Senke() As String
            Get
                Return ResourceManager.GetString("Senke", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die senkrecht ähnelt.
        '''</summary>
        Public Shared ReadOnly Property senkrecht() As String
            Get
                Return ResourceManager.GetString("senkrecht", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Sensoren ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Sensoren() As String
            Get
                Return ResourceManager.GetString("Sensoren", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Sicherheit ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Sicherheit() As String
            Get
                Return ResourceManager.GetString("Sicherheit", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Sicherheitsbereich ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Sicherheitsbereich() As String
            Get
                Return ResourceManager.GetString("Sicherheitsbereich", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Sicherheitstechnik ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Sicherheitstechnik() As String
            Get
                Return ResourceManager.GetString("Sicherheitstechnik", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Sichtschutz ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Sichtschutz() As String
            Get
                Return ResourceManager.GetString("Sichtschutz", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die sitzend ähnelt.
        '''</summary>
        Public Shared ReadOnly Property sitzend() As String
            Get
                Return ResourceManager.GetString("sitzend", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Sommer ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Sommer() As String
            Get
                Return ResourceManager.GetString("Sommer", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Sonderform ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Sonderform() As String
            Get
                Return ResourceManager.GetString("Sonderform", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Spänebehälter ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Spänebehälter() As String
            Get
                Return ResourceManager.GetString("Spänebehälter", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Späneförderer ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Späneförderer() As String
            Get
                Return ResourceManager.GetString("Späneförderer", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Sperrzaun ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Sperrzaun() As String
            Get
                Return ResourceManager.GetString("Sperrzaun", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die spezial ähnelt.
        '''</summary>
        Public Shared ReadOnly Property spezial() As String
            Get
                Return ResourceManager.GetString("spezial", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Spirale ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Spirale() As String
            Get
                Return ResourceManager.GetString("Spirale", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Spritzgiesen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Spritzgiesen() As String
            Get
                Return ResourceManager.GetString("Spritzgiesen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Spritzgiessen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Spritzgiessen() As String
            Get
                Return ResourceManager.GetString("Spritzgiessen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Spritzguss ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Spritzguss() As String
            Get
                Return ResourceManager.GetString("Spritzguss", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Sprossenstehleiter ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Sprossenstehleiter() As String
            Get
                Return ResourceManager.GetString("Sprossenstehleiter", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Stäbe ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Stäbe() As String
            Get
                Return ResourceManager.GetString("Stäbe", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Stäben ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Stäben() As String
            Get
                Return ResourceManager.GetString("Stäben", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Stahlablage ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Stahlablage() As String
            Get
                Return ResourceManager.GetString("Stahlablage", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Stahleinlage ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Stahleinlage() As String
            Get
                Return ResourceManager.GetString("Stahleinlage", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Stange ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Stange() As String
            Get
                Return ResourceManager.GetString("Stange", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Stangenmaterial ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Stangenmaterial() As String
            Get
                Return ResourceManager.GetString("Stangenmaterial", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Stangenpaket ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Stangenpaket() As String
            Get
                Return ResourceManager.GetString("Stangenpaket", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Stanzen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Stanzen() As String
            Get
                Return ResourceManager.GetString("Stanzen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Stanzmaschine ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Stanzmaschine() As String
            Get
                Return ResourceManager.GetString("Stanzmaschine", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Stapel ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Stapel() As String
            Get
                Return ResourceManager.GetString("Stapel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Stapler ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Stapler() As String
            Get
                Return ResourceManager.GetString("Stapler", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Start ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Start() As String
            Get
                Return ResourceManager.GetString("Start", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Station ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Station() As String
            Get
                Return ResourceManager.GetString("Station", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die stehend ähnelt.
        '''</summary>
        Public Shared ReadOnly Property stehend() As String
            Get
                Return ResourceManager.GetString("stehend", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Steuerung ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Steuerung() As String
            Get
                Return ResourceManager.GetString("Steuerung", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Strasse ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Strasse() As String
            Get
                Return ResourceManager.GetString("Strasse", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Strassenelement ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Strassenelement() As String
            Get
                Return ResourceManager.GetString("Strassenelement", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Strassenmarkierung ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Strassenmarkierung() As String
            Get
                Return ResourceManager.GetString("Strassenmarkierung", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Strukturierung ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Strukturierung() As String
            Get
                Return ResourceManager.GetString("Strukturierung", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Stufen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Stufen() As String
            Get
                Return ResourceManager.GetString("Stufen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Stuhl ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Stuhl() As String
            Get
                Return ResourceManager.GetString("Stuhl", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Symbol ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Symbol() As String
            Get
                Return ResourceManager.GetString("Symbol", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Systemleuchte ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Systemleuchte() As String
            Get
                Return ResourceManager.GetString("Systemleuchte", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Tafel ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Tafel() As String
            Get
                Return ResourceManager.GetString("Tafel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Tank ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Tank() As String
            Get
                Return ResourceManager.GetString("Tank", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Tastatur ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Tastatur() As String
            Get
                Return ResourceManager.GetString("Tastatur", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Technikmodul ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Technikmodul() As String
            Get
                Return ResourceManager.GetString("Technikmodul", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Teleskopmast ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Teleskopmast() As String
            Get
                Return ResourceManager.GetString("Teleskopmast", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Teller ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Teller() As String
            Get
                Return ResourceManager.GetString("Teller", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Terminalzugmaschine ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Terminalzugmaschine() As String
            Get
                Return ResourceManager.GetString("Terminalzugmaschine", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Textfeld ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Textfeld() As String
            Get
                Return ResourceManager.GetString("Textfeld", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Tisch ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Tisch() As String
            Get
                Return ResourceManager.GetString("Tisch", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Tischplatte ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Tischplatte() As String
            Get
                Return ResourceManager.GetString("Tischplatte", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Tischtrapez ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Tischtrapez() As String
            Get
                Return ResourceManager.GetString("Tischtrapez", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Tischwagen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Tischwagen() As String
            Get
                Return ResourceManager.GetString("Tischwagen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Toilette ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Toilette() As String
            Get
                Return ResourceManager.GetString("Toilette", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Tor ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Tor() As String
            Get
                Return ResourceManager.GetString("Tor", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Träger ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Träger() As String
            Get
                Return ResourceManager.GetString("Träger", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Tragkraft ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Tragkraft() As String
            Get
                Return ResourceManager.GetString("Tragkraft", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Traglast ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Traglast() As String
            Get
                Return ResourceManager.GetString("Traglast", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Tragwerk ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Tragwerk() As String
            Get
                Return ResourceManager.GetString("Tragwerk", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Transfer ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Transfer() As String
            Get
                Return ResourceManager.GetString("Transfer", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Transport ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Transport() As String
            Get
                Return ResourceManager.GetString("Transport", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Transportbehälter ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Transportbehälter() As String
            Get
                Return ResourceManager.GetString("Transportbehälter", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Transporter ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Transporter() As String
            Get
                Return ResourceManager.GetString("Transporter", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Transporthilfsmittel ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Transporthilfsmittel() As String
            Get
                Return ResourceManager.GetString("Transporthilfsmittel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die transportieren ähnelt.
        '''</summary>
        Public Shared ReadOnly Property transportieren() As String
            Get
                Return ResourceManager.GetString("transportieren", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Transportkiste ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Transportkiste() As String
            Get
                Return ResourceManager.GetString("Transportkiste", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Trapezpaneel ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Trapezpaneel() As String
            Get
                Return ResourceManager.GetString("Trapezpaneel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Trapeztisch ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Trapeztisch() As String
            Get
                Return ResourceManager.GetString("Trapeztisch", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Treppe ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Treppe() As String
            Get
                Return ResourceManager.GetString("Treppe", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Trog ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Trog() As String
            Get
                Return ResourceManager.GetString("Trog", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die TStütze ähnelt.
        '''</summary>
        Public Shared ReadOnly Property TStütze() As String
            Get
                Return ResourceManager.GetString("TStütze", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Tür ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Tür() As String
            Get
                Return ResourceManager.GetString("Tür", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Türen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Türen() As String
            Get
                Return ResourceManager.GetString("Türen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Turmsegment ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Turmsegment() As String
            Get
                Return ResourceManager.GetString("Turmsegment", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Typ ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Typ() As String
            Get
                Return ResourceManager.GetString("Typ", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Übergabe ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Übergabe() As String
            Get
                Return ResourceManager.GetString("Übergabe", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Umhausung ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Umhausung() As String
            Get
                Return ResourceManager.GetString("Umhausung", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die und ähnelt.
        '''</summary>
        Public Shared ReadOnly Property und() As String
            Get
                Return ResourceManager.GetString("und", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die unten ähnelt.
        '''</summary>
        Public Shared ReadOnly Property unten() As String
            Get
                Return ResourceManager.GetString("unten", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die variabel ähnelt.
        '''</summary>
        Public Shared ReadOnly Property variabel() As String
            Get
                Return ResourceManager.GetString("variabel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Verbindungsstück ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Verbindungsstück() As String
            Get
                Return ResourceManager.GetString("Verbindungsstück", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Verengung ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Verengung() As String
            Get
                Return ResourceManager.GetString("Verengung", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Verkehrsfläche ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Verkehrsfläche() As String
            Get
                Return ResourceManager.GetString("Verkehrsfläche", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Verkehrszeichen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Verkehrszeichen() As String
            Get
                Return ResourceManager.GetString("Verkehrszeichen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Verpackung ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Verpackung() As String
            Get
                Return ResourceManager.GetString("Verpackung", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Verschraubungen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Verschraubungen() As String
            Get
                Return ResourceManager.GetString("Verschraubungen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die verschweisst ähnelt.
        '''</summary>
        Public Shared ReadOnly Property verschweisst() As String
            Get
                Return ResourceManager.GetString("verschweisst", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Versorgung ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Versorgung() As String
            Get
                Return ResourceManager.GetString("Versorgung", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die vertikal ähnelt.
        '''</summary>
        Public Shared ReadOnly Property vertikal() As String
            Get
                Return ResourceManager.GetString("vertikal", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die VertikalBearbeitungszentrum ähnelt.
        '''</summary>
        Public Shared ReadOnly Property VertikalBearbeitungszentrum() As String
            Get
                Return ResourceManager.GetString("VertikalBearbeitungszentrum", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Vertikaldrehmaschine ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Vertikaldrehmaschine() As String
            Get
                Return ResourceManager.GetString("Vertikaldrehmaschine", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Vertikalfräsmaschine ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Vertikalfräsmaschine() As String
            Get
                Return ResourceManager.GetString("Vertikalfräsmaschine", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Vertikalhaspel ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Vertikalhaspel() As String
            Get
                Return ResourceManager.GetString("Vertikalhaspel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die vier ähnelt.
        '''</summary>
        Public Shared ReadOnly Property vier() As String
            Get
                Return ResourceManager.GetString("vier", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die vierfach ähnelt.
        '''</summary>
        Public Shared ReadOnly Property vierfach() As String
            Get
                Return ResourceManager.GetString("vierfach", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die vierrädrig ähnelt.
        '''</summary>
        Public Shared ReadOnly Property vierrädrig() As String
            Get
                Return ResourceManager.GetString("vierrädrig", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die voll ähnelt.
        '''</summary>
        Public Shared ReadOnly Property voll() As String
            Get
                Return ResourceManager.GetString("voll", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Vollsperrung ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Vollsperrung() As String
            Get
                Return ResourceManager.GetString("Vollsperrung", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Vorfahrt ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Vorfahrt() As String
            Get
                Return ResourceManager.GetString("Vorfahrt", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die vzFussplatte ähnelt.
        '''</summary>
        Public Shared ReadOnly Property vzFussplatte() As String
            Get
                Return ResourceManager.GetString("vzFussplatte", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Wälzfräsen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Wälzfräsen() As String
            Get
                Return ResourceManager.GetString("Wälzfräsen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Wälzfräsmaschine ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Wälzfräsmaschine() As String
            Get
                Return ResourceManager.GetString("Wälzfräsmaschine", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Wand ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Wand() As String
            Get
                Return ResourceManager.GetString("Wand", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Wandbefestigung ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Wandbefestigung() As String
            Get
                Return ResourceManager.GetString("Wandbefestigung", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Wanddrehkran ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Wanddrehkran() As String
            Get
                Return ResourceManager.GetString("Wanddrehkran", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Wärmeofen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Wärmeofen() As String
            Get
                Return ResourceManager.GetString("Wärmeofen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Waschbecken ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Waschbecken() As String
            Get
                Return ResourceManager.GetString("Waschbecken", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Wasseranschluss ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Wasseranschluss() As String
            Get
                Return ResourceManager.GetString("Wasseranschluss", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Wege ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Wege() As String
            Get
                Return ResourceManager.GetString("Wege", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Weiche ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Weiche() As String
            Get
                Return ResourceManager.GetString("Weiche", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die weiss ähnelt.
        '''</summary>
        Public Shared ReadOnly Property weiss() As String
            Get
                Return ResourceManager.GetString("weiss", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Werkbank ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Werkbank() As String
            Get
                Return ResourceManager.GetString("Werkbank", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Werker ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Werker() As String
            Get
                Return ResourceManager.GetString("Werker", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Werkzeugfräsmaschine ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Werkzeugfräsmaschine() As String
            Get
                Return ResourceManager.GetString("Werkzeugfräsmaschine", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Werkzeughubwagen ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Werkzeughubwagen() As String
            Get
                Return ResourceManager.GetString("Werkzeughubwagen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Werkzeugschrank ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Werkzeugschrank() As String
            Get
                Return ResourceManager.GetString("Werkzeugschrank", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Whiteboard ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Whiteboard() As String
            Get
                Return ResourceManager.GetString("Whiteboard", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Windkraftwerk ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Windkraftwerk() As String
            Get
                Return ResourceManager.GetString("Windkraftwerk", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die witterungsbeständig ähnelt.
        '''</summary>
        Public Shared ReadOnly Property witterungsbeständig() As String
            Get
                Return ResourceManager.GetString("witterungsbeständig", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die WZAufnahme ähnelt.
        '''</summary>
        Public Shared ReadOnly Property WZAufnahme() As String
            Get
                Return ResourceManager.GetString("WZAufnahme", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Zaun ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Zaun() As String
            Get
                Return ResourceManager.GetString("Zaun", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Zeichnungshalter ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Zeichnungshalter() As String
            Get
                Return ResourceManager.GetString("Zeichnungshalter", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Zentrifuge ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Zentrifuge() As String
            Get
                Return ResourceManager.GetString("Zentrifuge", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Zentrifugieren ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Zentrifugieren() As String
            Get
                Return ResourceManager.GetString("Zentrifugieren", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Ziegel ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Ziegel() As String
            Get
                Return ResourceManager.GetString("Ziegel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Zubehör ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Zubehör() As String
            Get
                Return ResourceManager.GetString("Zubehör", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Zugmaschine ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Zugmaschine() As String
            Get
                Return ResourceManager.GetString("Zugmaschine", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Zugverkehr ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Zugverkehr() As String
            Get
                Return ResourceManager.GetString("Zugverkehr", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die zweiachsige ähnelt.
        '''</summary>
        Public Shared ReadOnly Property zweiachsige() As String
            Get
                Return ResourceManager.GetString("zweiachsige", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die zweifach ähnelt.
        '''</summary>
        Public Shared ReadOnly Property zweifach() As String
            Get
                Return ResourceManager.GetString("zweifach", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Zweig ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Zweig() As String
            Get
                Return ResourceManager.GetString("Zweig", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Zweirichtungsverkehr ähnelt.
        '''</summary>
        Public Shared ReadOnly Property Zweirichtungsverkehr() As String
            Get
                Return ResourceManager.GetString("Zweirichtungsverkehr", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die zweiseitig ähnelt.
        '''</summary>
        Public Shared ReadOnly Property zweiseitig() As String
            Get
                Return ResourceManager.GetString("zweiseitig", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
