' Translates between VistableObjectTypes members and the name strings that stand for them, in both
' directions. It also offers shared shortcuts that wrap a Visio shape in a new visTABLEBasicObject
' to read or write its colour, text, safety area and type. The reverse lookup builds every
' candidate string from the same forward Select Case, reached through the single shared instance.
' The two directions only drift apart when a member gets a Case in one Select but not the other.
' Each shortcut checks the shape for Nothing first and builds a fresh wrapper per call, so this
' class keeps no shape state between calls.
Imports System.Windows.Media
Imports Valvato.Vistable.BasicObjectProperties

Friend Class VisTableObjectServiceProvider

#Region "Members"

    ''' <summary>
    ''' Single shared instance, created on the first GetInstance call and reused after that. The
    ''' class has no other field, so the instance only serves to reach the instance methods.
    ''' </summary>
    Private Shared _instance As VisTableObjectServiceProvider

#End Region



#Region "Constructors"

    ''' <summary>
    ''' Reverse of visTableObjectType: compares value with the name of each listed member in turn
    ''' and returns the first member whose name matches. For example, "KANTE" yields EDGE and "Np"
    ''' yields ORIGIN. MODULECHILD_LEGACY, UNDEFINED, UNDEFINED_PACKET and PACKET have no Case here,
    ''' so they can never be returned.
    ''' </summary>
    Friend Function visTableObjectTypeValue(value As String) As VistableObjectTypes
        Select Case value
            ' Each Case calls GetInstance and rebuilds the name from the forward table, so the
            ' compared strings are exactly the ones that table produces. A member added to the
            ' enum needs a Case here too, or its name reads back as UNKNOWN.
            Case (GetInstance().visTableObjectType(VistableObjectTypes.DXF))
                Return VistableObjectTypes.DXF
            Case (GetInstance().visTableObjectType(VistableObjectTypes.LEGACYCADFAILBACKPICTURE))
                Return VistableObjectTypes.LEGACYCADFAILBACKPICTURE

            Case (GetInstance().visTableObjectType(VistableObjectTypes.LEGACYCADREEMBEDDED))
                Return VistableObjectTypes.LEGACYCADREEMBEDDED
            Case (GetInstance().visTableObjectType(VistableObjectTypes.AREA))
                Return VistableObjectTypes.AREA
            Case (GetInstance().visTableObjectType(VistableObjectTypes.AREAHANDLE))
                Return VistableObjectTypes.AREAHANDLE
            Case (GetInstance().visTableObjectType(VistableObjectTypes.ARROW))
                Return VistableObjectTypes.ARROW
            Case (GetInstance().visTableObjectType(VistableObjectTypes.CAD))
                Return VistableObjectTypes.CAD
            Case (GetInstance().visTableObjectType(VistableObjectTypes.CAMERA))
                Return VistableObjectTypes.CAMERA
            Case (GetInstance().visTableObjectType(VistableObjectTypes.CIRCLE))
                Return VistableObjectTypes.CIRCLE
            Case (GetInstance().visTableObjectType(VistableObjectTypes.EDGE))
                Return VistableObjectTypes.EDGE
            Case (GetInstance().visTableObjectType(VistableObjectTypes.EDGEINDICATOR))
                Return VistableObjectTypes.EDGEINDICATOR
            Case (GetInstance().visTableObjectType(VistableObjectTypes.EXTERNAL))
                Return VistableObjectTypes.EXTERNAL
            Case (GetInstance().visTableObjectType(VistableObjectTypes.FLOWHANDLESINK))
                Return VistableObjectTypes.FLOWHANDLESINK
            Case (GetInstance().visTableObjectType(VistableObjectTypes.FLOWHANDLESOURCE))
                Return VistableObjectTypes.FLOWHANDLESOURCE
            Case (GetInstance().visTableObjectType(VistableObjectTypes.FRAME))
                Return VistableObjectTypes.FRAME
            Case (GetInstance().visTableObjectType(VistableObjectTypes.GROUP))
                Return VistableObjectTypes.GROUP
            Case (GetInstance().visTableObjectType(VistableObjectTypes.IMAGE))
                Return VistableObjectTypes.IMAGE
            Case (GetInstance().visTableObjectType(VistableObjectTypes.MARKUPINK))
                Return VistableObjectTypes.MARKUPINK
            Case (GetInstance().visTableObjectType(VistableObjectTypes.MEASURELINE))
                Return VistableObjectTypes.MEASURELINE
            Case (GetInstance().visTableObjectType(VistableObjectTypes.MEASUREPOINT))
                Return VistableObjectTypes.MEASUREPOINT
            Case (GetInstance().visTableObjectType(VistableObjectTypes.MODULEMASTER))
                Return VistableObjectTypes.MODULEMASTER
            Case (GetInstance().visTableObjectType(VistableObjectTypes.MODULEOBJECT))
                Return VistableObjectTypes.MODULEOBJECT
            Case (GetInstance().visTableObjectType(VistableObjectTypes.NODE))
                Return VistableObjectTypes.NODE
            Case (GetInstance().visTableObjectType(VistableObjectTypes.ORIGIN))
                Return VistableObjectTypes.ORIGIN
            Case (GetInstance().visTableObjectType(VistableObjectTypes.PMEASURE))
                Return VistableObjectTypes.PMEASURE
            Case (GetInstance().visTableObjectType(VistableObjectTypes.POLYGON))
                Return VistableObjectTypes.POLYGON
            Case (GetInstance().visTableObjectType(VistableObjectTypes.POLYGONPOINT))
                Return VistableObjectTypes.POLYGONPOINT
            Case (GetInstance().visTableObjectType(VistableObjectTypes.SAFETYDISTANCE))
                Return VistableObjectTypes.SAFETYDISTANCE
            Case (GetInstance().visTableObjectType(VistableObjectTypes.TEXTFIELD))
                Return VistableObjectTypes.TEXTFIELD
            Case (GetInstance().visTableObjectType(VistableObjectTypes.TXT))
                Return VistableObjectTypes.TXT
            Case (GetInstance().visTableObjectType(VistableObjectTypes.UNKNOWN))
                Return VistableObjectTypes.UNKNOWN
            Case (GetInstance().visTableObjectType(VistableObjectTypes.WATERMARK))
                Return VistableObjectTypes.WATERMARK
            Case (GetInstance().visTableObjectType(VistableObjectTypes.PREVIEWPULK))
                Return VistableObjectTypes.PREVIEWPULK
            Case (GetInstance().visTableObjectType(VistableObjectTypes.TEMP2D))
                Return VistableObjectTypes.TEMP2D

            ' Any string that matches none of the names falls through to UNKNOWN instead of
            ' raising an error.
            Case Else
                Return VistableObjectTypes.UNKNOWN
        End Select

    End Function


#End Region
    ''' <summary>
    ''' Gets the instance.
    ''' </summary>
    ''' <returns>VisTableObjectServiceProvider </returns>
    ''' <remarks></remarks>
    Friend Shared Function GetInstance() As VisTableObjectServiceProvider
        If _instance Is Nothing Then
            _instance = New VisTableObjectServiceProvider()
        End If

        Return _instance
    End Function

    ''' <summary>
    ''' Shared route to the name table for callers without an instance. It delegates to the single
    ''' instance, so both routes give identical strings.
    ''' </summary>
    Friend Shared Function visTableObjectTypeShared(type As VistableObjectTypes) As String
        Return GetInstance().visTableObjectType(type)
    End Function

    ''' <summary>
    ''' VisTableObjectType type
    ''' </summary>
    ''' <param name="type"></param>
    ''' <returns>string</returns>
    ''' <remarks>Useds in the visio layer as Text</remarks>
    Friend Function visTableObjectType(type As VistableObjectTypes) As String

        ' Each member maps to one fixed string, which visTableObjectTypeValue compares against
        ' when reading types back. Renaming a string here changes both directions at once, so any
        ' string produced before the rename would then read back as UNKNOWN.
        Select Case type

            Case VistableObjectTypes.AREA
                Return "Flaeche"

            Case VistableObjectTypes.AREAHANDLE
                Return "Flaechenhandle"

            Case VistableObjectTypes.ARROW
                Return "Pfeil"

            Case VistableObjectTypes.CAD

                Return "Cad"

            Case VistableObjectTypes.CAMERA
                Return "Kamera"


            Case VistableObjectTypes.CIRCLE
                Return "Kreis"

            Case VistableObjectTypes.EDGE
                Return "KANTE"
            Case VistableObjectTypes.EDGEINDICATOR
                Return "EdgeIndicator"

            Case VistableObjectTypes.EXTERNAL
                Return "External"

            Case VistableObjectTypes.FLOWHANDLESINK
                Return "FLOWSINK"

            Case VistableObjectTypes.FLOWHANDLESOURCE
                Return "FLOWSRC"

            Case VistableObjectTypes.FRAME
                Return "Rahmen"

            Case VistableObjectTypes.GROUP
                Return "Gruppe"
            Case VistableObjectTypes.MARKUPINK
                Return "MarkupInk"
            Case VistableObjectTypes.MEASURELINE
                Return "MeasureLine"
            Case VistableObjectTypes.MEASUREPOINT
                Return "MeasurePoint"


            Case VistableObjectTypes.MODULEMASTER
                Return "modulMaster"

            Case VistableObjectTypes.MODULEOBJECT
                Return "modul"

            Case VistableObjectTypes.NODE
                Return "KNOTEN"

            Case VistableObjectTypes.ORIGIN
                Return "Np"
            Case VistableObjectTypes.IMAGE
                Return "Image"
            Case VistableObjectTypes.PMEASURE
                Return "PermanentMeasure"

            Case VistableObjectTypes.POLYGON
                Return "Polygon"

            Case VistableObjectTypes.POLYGONPOINT
                Return "PolygonPoint"

            Case VistableObjectTypes.SAFETYDISTANCE
                Return "Sicherheitsabstand"

            Case VistableObjectTypes.TEXTFIELD
                Return "TextField"

            Case VistableObjectTypes.TXT
                Return "Text"

            Case VistableObjectTypes.UNKNOWN
                Return "Unbekannt"

            Case VistableObjectTypes.WATERMARK
                Return "Wm"
            Case VistableObjectTypes.DXF

                Return "Dxf"
            Case VistableObjectTypes.LEGACYCADFAILBACKPICTURE
                Return "LegacyCadFailbackPicture"

            Case VistableObjectTypes.LEGACYCADREEMBEDDED

                Return "LegacyCadReEmbedded"
            Case VistableObjectTypes.PREVIEWPULK

                Return "PREVIEWPULK"
            Case VistableObjectTypes.TEMP2D

                Return "Temp2D"


            ' Reached by MODULECHILD_LEGACY, UNDEFINED, UNDEFINED_PACKET, PACKET and any integer
            ' cast to the enum outside its members. For example, PACKET gives "Unbekannt", and
            ' visTableObjectTypeValue turns that into UNKNOWN, not PACKET.
            Case Else
                Return "Unbekannt"
        End Select
    End Function

#Region "Color"

    ''' <summary>
    ''' Reads or writes the colour through a new visTABLEBasicObject around shp, viewed as
    ''' IvisTABLEBasicObject. With shp Nothing the getter returns Nothing and the setter does
    ''' nothing, so the wrapper is never built for a missing shape.
    ''' </summary>
    Friend Shared Property Color(shp As Microsoft.Office.Interop.Visio.Shape) As VistableColour
        Get

            If shp Is Nothing Then Return Nothing

            Return CType(New visTABLEBasicObject(shp), IvisTABLEBasicObject).Color
        End Get

        Set(value As VistableColour)

            If shp Is Nothing Then Exit Property

            CType(New visTABLEBasicObject(shp), IvisTABLEBasicObject).Color = value
        End Set
    End Property

#End Region
#Region "SafetyArea"

    ''' <summary>
    ''' Casts a new wrapper to the generic interface over Visio shapes, the interface that declares
    ''' SafetyAreaObject, and returns its safety area. A Nothing shape gives Nothing.
    ''' </summary>
    Friend Shared Function SafetyAreaObject(value As Microsoft.Office.Interop.Visio.Shape) As SafetyObject

        If value Is Nothing Then Return Nothing

        Return CType(New visTABLEBasicObject(value), IvisTABLEBasicObject(Of Microsoft.Office.Interop.Visio.Shape)).SafetyAreaObject

    End Function

#End Region

#Region "Text"
    ''' <summary>
    ''' Same pattern as Color: a Nothing shape reads as an empty string and ignores writes.
    ''' Otherwise each access builds a new wrapper and reads or writes its Text.
    ''' </summary>
    Friend Shared Property Text(shp As Microsoft.Office.Interop.Visio.Shape) As String
        Get

            If shp Is Nothing Then Return ""

            Return CType(New visTABLEBasicObject(shp), IvisTABLEBasicObject).Text
        End Get
        Set(value As String)

            If shp Is Nothing Then Exit Property

            CType(New visTABLEBasicObject(shp), IvisTABLEBasicObject).Text = value
        End Set
    End Property


#End Region
#Region "Type"


    ''' <summary>
    ''' This overload goes from shape to member, while the instance overload taking a member goes
    ''' from member to name string.
    ''' </summary>
    Friend Shared Function visTableObjectType(value As Microsoft.Office.Interop.Visio.Shape) As VistableObjectTypes

        ' Return Nothing from a function that returns an enum yields the default value 0, which is
        ' the first member, AREA. So a Nothing shape reports AREA, not UNKNOWN.
        If value Is Nothing Then Return Nothing

        ' The member comes from the wrapper's VisTableObjectType property, not from
        ' visTableObjectTypeValue in this class.
        Return New visTABLEBasicObject(value).VisTableObjectType

    End Function
#End Region

End Class
