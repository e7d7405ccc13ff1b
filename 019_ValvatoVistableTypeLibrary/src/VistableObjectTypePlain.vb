' Lists the object-type keys as string constants and groups them into arrays: every type, the
' types allowed inside modules, and the temporary types. Each property builds a new array on each
' call, so callers may alter the result without effect on others. The values mix casing, such as
' "KANTE" and "Flaeche", so comparisons must use the exact string.
Imports System

Public NotInheritable Class VistableObjectTypePlain

    Public Const FLAECHE As String = "Flaeche"
    ''' <summary>
    ''' Constants without As String take their type from the string literal, so PFEIL, BILD, CAD,
    ''' UNKNOWN and CAMERA are Strings too.
    ''' </summary>
    Public Const PFEIL = "Pfeil"
    Public Const BILD = "Image"
    Public Const CAD = "Cad"
    Public Const UNKNOWN = "Unbekannt"
    Public Const CAMERA = "Kamera"
    Public Const KANTE As String = "KANTE"
    Public Const KNOTEN As String = "KNOTEN"
    Public Const NULLPUNKT As String = "Np"
    Public Const SICHERHEITSABSTAND As String = "Sicherheitsabstand"
    Public Const FLAECHENHANDLE As String = "Flaechenhandle"
    Public Const RAHMEN As String = "Rahmen"
    Public Const GRUPPE As String = "Gruppe"
    Public Const TXT As String = "Text"
    Public Const WM As String = "Wm"
    Public Const KREIS As String = "Kreis"
    Public Const FLOWHANDLESRC As String = "FLOWSRC"
    Public Const FLOWHANDLESINK As String = "FLOWSINK"
    Public Const POLYGON As String = "Polygon"
    Public Const POLYGONPOINT As String = "PolygonPoint"
    ''' <summary>
    ''' The brackets let the keyword Module serve as the constant's name.
    ''' </summary>
    Public Const [MODULE] As String = "modul"
    Public Const MODULEMASTER As String = "modulMaster"
    Public Const MEASUREPOINT As String = "MeasurePoint"
    Public Const MEASURELINE As String = "MeasureLine"
    Public Const EXTERNAL As String = "External"
    Public Const MARKUPINK As String = "MarkupInk"
    Public Const EDGEINDICATOR As String = "EdgeIndicator"
    Public Const PMEASURE As String = "PermanentMeasure"
    Public Const TEXTFELD As String = "TextField"
    Public Const TEMP2D As String = "Temp2D"
    Public Const DXF As String = "Dxf"
    Public Const LEGACYCADREEMBEDDED = "LegacyCadReEmbedded"
    Public Const LEGACYCADFAILBACKPICTURE = "LegacyCadFailbackPicture"
    Public Const PREVIEWPULK As String = "PREVIEWPULK"
    Public Const SIGN As String = "Sign"


    ''' <summary>
    ''' Holds all 35 constants in declaration order; a new constant is listed only if it is added
    ''' here by hand.
    ''' </summary>
    Public Shared ReadOnly Property AllTypes() As String()
        Get
            Dim list As New List(Of String)
            list.Add(FLAECHE)
            list.Add(PFEIL)
            list.Add(BILD)
            list.Add(CAD)
            list.Add(UNKNOWN)
            list.Add(CAMERA)
            list.Add(KANTE)
            list.Add(KNOTEN)
            list.Add(NULLPUNKT)
            list.Add(SICHERHEITSABSTAND)
            list.Add(FLAECHENHANDLE)
            list.Add(RAHMEN)
            list.Add(GRUPPE)
            list.Add(TXT)
            list.Add(WM)
            list.Add(KREIS)
            list.Add(FLOWHANDLESRC)
            list.Add(FLOWHANDLESINK)
            list.Add(POLYGON)
            list.Add(POLYGONPOINT)
            list.Add([MODULE])
            list.Add(MODULEMASTER)
            list.Add(MEASUREPOINT)
            list.Add(MEASURELINE)
            list.Add(EXTERNAL)
            list.Add(MARKUPINK)
            list.Add(EDGEINDICATOR)
            list.Add(PMEASURE)
            list.Add(TEXTFELD)
            list.Add(TEMP2D)
            list.Add(DXF)
            list.Add(LEGACYCADREEMBEDDED)
            list.Add(LEGACYCADFAILBACKPICTURE)
            list.Add(PREVIEWPULK)
            list.Add(SIGN)
            Return list.ToArray
        End Get
    End Property

    ''' <summary>
    ''' Unlike the other lists this is an instance property, so it needs an object, e.g. New
    ''' VistableObjectTypePlain().AllowedInModules; its nine entries share none with TemporaryTypes.
    ''' </summary>
    Public ReadOnly Property AllowedInModules() As String()
        Get
            Dim list As New List(Of String)
            list.Add(FLAECHE)
            list.Add(UNKNOWN)
            list.Add(KANTE)
            list.Add(KNOTEN)
            list.Add(KREIS)
            list.Add(POLYGON)
            list.Add(MODULEMASTER)
            list.Add(PMEASURE)
            list.Add(TEXTFELD)
            Return list.ToArray
        End Get
    End Property


    ''' <summary>
    ''' Eleven types, all also in AllTypes; PMEASURE is not among them, while MEASUREPOINT and
    ''' MEASURELINE are.
    ''' </summary>
    Public Shared ReadOnly Property TemporaryTypes As String()
        Get
            Dim list As New List(Of String)
            list.Add(FLAECHENHANDLE)
            list.Add(RAHMEN)
            list.Add(GRUPPE)
            list.Add(FLOWHANDLESRC)
            list.Add(FLOWHANDLESINK)
            list.Add(POLYGONPOINT)
            list.Add(MEASUREPOINT)
            list.Add(MEASURELINE)
            list.Add(EDGEINDICATOR)
            list.Add(TEMP2D)
            list.Add(PREVIEWPULK)
            Return list.ToArray
        End Get
    End Property


End Class
