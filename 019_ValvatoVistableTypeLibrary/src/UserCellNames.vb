' Translates between the UserCells kinds and the names under which those kinds are stored as
' cells, in both directions. UserCellName turns a kind into the one spelling it writes.
' UserCellFromName turns a stored name back into a kind. It accepts that spelling plus older
' lower-case variants, and returns _ERROR for anything it does not recognise. The two functions
' must stay paired: each string UserCellName returns needs a matching case in UserCellFromName, or
' a cell written under it reads back as _ERROR. The enum's alias block lets code that uses other
' spellings reach the same cells, because an alias shares its target's value.
Option Strict On

''' <summary>
''' Holds only shared members, so the mapping is called directly on the class, as in
''' UserCellNames.UserCellName(UserCellNames.UserCells.Z).
''' </summary>
Public NotInheritable Class UserCellNames

    ''' <summary>
    ''' Members without an initializer take positional values starting at 0. So SkalX_LEGACY is 0,
    ''' FlowObject is 3 and Z is 4. Inserting or removing a member above the alias block shifts
    ''' every later value, and each alias moves with its target.
    ''' </summary>
    Enum UserCells
        ''' <summary>
        ''' Legacy kinds keep their cases in both functions, so cells saved under these names are
        ''' still recognised when read.
        ''' </summary>
        SkalX_LEGACY ' LEGACY -> nicht mehr benutzen; nur für Rueckwaertskompatiblitaet 
        SkalY_LEGACY ' LEGACY -> nicht mehr benutzen; nur für Rueckwaertskompatiblitaet 
        SkalZ_LEGACY ' LEGACY -> nicht mehr benutzen; nur für Rueckwaertskompatiblitaet 
        FlowObject
        Z
        Locked
        Filename
        Typ
        CollisionObject
        AreaTxtVisible
        ZHeight
        AreaLocked
        Group
        Network
        FlowID
        FloorHeight
        ''' <summary>
        ''' UserCellFromName returns this kind when no case matches. UserCellName has no case for
        ''' it, so asking for its name falls through to the empty return.
        ''' </summary>
        _ERROR
        OldWidth
        OldHeight
        OldLocPinX
        OldLocPinY
        CopyCutKey
        CopyCutSourceUid
        LinkToFileFile3D_LEGACY ' LEGACY -> nicht mehr benutzen; nur für Rueckwaertskompatiblitaet 
        CustomAttributesOfHeadOfGroup_LEGACY ' LEGACY -> nicht mehr benutzen; nur für Rueckwaertskompatiblitaet 
        CustomAttributes
        FlowDivider
        MaximumIntensity
        INTERNAL_SCALE
        PAGE_SCALE
        SCALE
        ProjectInformations
        VersionUsedForWritingLayout
        TransparencyValueOfArea
        ShadowVisible
        Hidden
        CaptionVisible
        FlowInX
        FlowOutX
        FlowInY
        FlowOutY
        TemporaryWildCard_LEGACY ' LEGACY -> nicht mehr benutzen; nur für Rueckwaertskompatiblitaet 
        Pivot
        FieldOfView
        PolygonGUID
        PolygonNumber
        TriggerSource_LEGACY ' LEGACY -> nicht mehr benutzen; nur für Rueckwaertskompatiblitaet 
        ' strings neu für neue benennung bei scripten
        valvato_vistable_Measure_vertical_ReferenceShape
        valvato_vistable_Measure_vertical_SinkShape
        valvato_vistable_Measure_horizontal_ReferenceShape
        valvato_vistable_Measure_horizontal_SinkShape
        valvato_vistable_Measure_free_ReferenceShape
        valvato_vistable_Measure_free_SinkShape
        LayersVisible
        LayersLocked
        Flows
        FlowsLogix
        Cameras
        Viewports
        UniqueIdType
        LegacyCadFileName_LEGACY ' LEGACY -> nicht mehr benutzen; nur für Rueckwaertskompatiblitaet 
        ExternalId
        GroupBossSaved
        Cad2ShapeInitialWidth
        Cad2ShapeInitialHeight
        Cad2ShapeInitialScaleFactor
        Cad2ShapeLinesCount
        Cad2ShapeCadData
        Cad2ShapeCadFileName
        Cad2ShapeVrmlData
        Cad2ShapeVrmlFileName
        TransportationTypeToNetwork_LEGACY ' LEGACY -> nicht mehr benutzen; nur für Rueckwaertskompatiblitaet
        Intensity_LEGACY ' LEGACY -> nicht mehr benutzen; nur für Rueckwaertskompatiblitaet
        ModuleChilds_LEGACY ' LEGACY -> nicht mehr benutzen; nur für Rueckwaertskompatiblitaet 
        LargeIds ' large numbers (bigger than int16) like Guids or timestamps
        dxEdge_LEGACY ' LEGACY -> nicht mehr benutzen; nur für Rueckwaertskompatiblitaet
        dyEdge_LEGACY ' LEGACY -> nicht mehr benutzen; nur für Rueckwaertskompatiblitaet
        OriginalColor
        OriginalTransparency
        Marked
        VMajor_LEGACY ' LEGACY -> nicht mehr benutzen; nur für Rueckwaertskompatiblitaet
        VMinor_LEGACY ' LEGACY -> nicht mehr benutzen; nur für Rueckwaertskompatiblitaet
        VRevision_LEGACY ' LEGACY -> nicht mehr benutzen; nur für Rueckwaertskompatiblitaet
        hideObjectCaption
        dataBaseIsPlatin
        Valvato_Vistable_Replace_Surrogates
        ''' <summary>
        ''' PictureData is the last member with an implicit value. New kinds belong above the alias
        ''' block. A member added after vu_doc_HiddenCaption would take hideObjectCaption + 1, which
        ''' is already the value of dataBaseIsPlatin, so the two would become indistinguishable.
        ''' </summary>
        PictureData
        ' Further names for the kinds above, as other parts spell them. Each takes the value
        ' of the kind whose stored cell it reads, so it saves and reads under the same name.
        height = ZHeight
        is_collision_object = CollisionObject
        is_flow_object = FlowObject
        show_title = CaptionVisible
        show_transparent = TransparencyValueOfArea
        AreaTextVisible = AreaTxtVisible
        Shadow = ShadowVisible
        IsAreaLocked = AreaLocked
        IsLatched = Locked
        HideIn3D = Hidden
        PathTo3DFile = Filename
        ATTRIBUTEXML = CustomAttributes
        ''' <summary>
        ''' Network is stored as "Netzname", so this alias reads and writes the "Netzname" cell.
        ''' </summary>
        AusschnittName = Network
        BildDateiDaten = PictureData
        FlowpointInX = FlowInX
        FlowpointInY = FlowInY
        FlowpointOutX = FlowOutX
        FlowpointOutY = FlowOutY
        InitialDXFWidth = Cad2ShapeInitialWidth
        InitialDXFHeight = Cad2ShapeInitialHeight
        LinesCountOutOfDXF = Cad2ShapeLinesCount
        MeasureSourceVertical = valvato_vistable_Measure_vertical_ReferenceShape
        MeasureSinkVertical = valvato_vistable_Measure_vertical_SinkShape
        MeasureSourceHorizontal = valvato_vistable_Measure_horizontal_ReferenceShape
        MeasureSinkHorizontal = valvato_vistable_Measure_horizontal_SinkShape
        MeasureSourceAligned = valvato_vistable_Measure_free_ReferenceShape
        MeasureSinkAligned = valvato_vistable_Measure_free_SinkShape
        vu_CONECTIONOBJECT_FLOW_ID = FlowID
        vu_doc_HiddenCaption = hideObjectCaption
    End Enum

    ''' <summary>
    ''' Picks the stored name by matching the enum value against one case per kind. Only one
    ''' spelling is ever written per kind, even where UserCellFromName accepts several. Stored names
    ''' often differ from the enum names: FlowObject gives "Flussobjekt" and GroupBossSaved gives
    ''' "boss". Callers must not assume the enum name is the cell name.
    ''' </summary>
    Public Shared Function UserCellName(ByVal type As UserCells) As String
        Select Case type
            Case UserCells.PictureData : Return "PictureData"
            Case UserCells.FlowsLogix : Return "FlowsLogix"
            Case UserCells.Valvato_Vistable_Replace_Surrogates : Return "Valvato_Vistable_Replace_Surrogates"
            Case UserCells.dataBaseIsPlatin : Return "dataBaseIsPlatin"
            Case UserCells.hideObjectCaption : Return "hideObjectCaption"
            ' Legacy kinds still get their stored names here, so existing cells under those names
            ' can be addressed.
            Case UserCells.dxEdge_LEGACY : Return "dxEdge"
            Case UserCells.dyEdge_LEGACY : Return "dyEdge"
            Case UserCells.OriginalColor : Return "OriginalColor"
            Case UserCells.OriginalTransparency : Return "OriginalTransparency"
            Case UserCells.Marked : Return "Marked"
            Case UserCells.VMajor_LEGACY : Return "VMajor"
            Case UserCells.VMinor_LEGACY : Return "VMinor"
            Case UserCells.VRevision_LEGACY : Return "VRevision"
            Case UserCells.LargeIds : Return "LargeIds"
            Case UserCells.ModuleChilds_LEGACY : Return "modulChilds"
            ' A short stored name such as "srcUID" or "cck" must match a case in UserCellFromName
            ' character for character. The reverse lookup compares exact strings for everything
            ' except the two layer kinds.
            Case UserCells.CopyCutSourceUid : Return "srcUID"
            Case UserCells.Intensity_LEGACY : Return "Intensity"
            Case UserCells.TransportationTypeToNetwork_LEGACY : Return "TransportationTypeToNetwork"
            ' All eight Cad2Shape kinds share one stored prefix. Each has an exact reverse case
            ' further down, so changing a string here also means changing its counterpart there.
            Case UserCells.Cad2ShapeCadData : Return "Valvato_Vistable_Touch_CAD2Shape_CADData"
            Case UserCells.Cad2ShapeCadFileName : Return "Valvato_Vistable_Touch_CAD2Shape_CADFilename"
            Case UserCells.Cad2ShapeVrmlData : Return "Valvato_Vistable_Touch_CAD2Shape_VrmlData"
            Case UserCells.Cad2ShapeVrmlFileName : Return "Valvato_Vistable_Touch_CAD2Shape_VrmlFilename"
            Case UserCells.Cad2ShapeLinesCount : Return "Valvato_Vistable_Touch_CAD2Shape_LinesCount"
            Case UserCells.Cad2ShapeInitialWidth : Return "Valvato_Vistable_Touch_CAD2Shape_InitialWidth"
            Case UserCells.Cad2ShapeInitialHeight : Return "Valvato_Vistable_Touch_CAD2Shape_InitialHeight"
            Case UserCells.Cad2ShapeInitialScaleFactor : Return "Valvato_Vistable_Touch_CAD2Shape_InitialScaleFactor"
            Case UserCells.GroupBossSaved : Return "boss"
            Case UserCells.Flows : Return "Flows"
            Case UserCells.Cameras : Return "Cameras"
            Case UserCells.Viewports : Return "Viewports"
            Case UserCells.SkalX_LEGACY : Return "SkalX"
            Case UserCells.SkalY_LEGACY : Return "SkalY"
            Case UserCells.SkalZ_LEGACY : Return "SkalZ"
            ' Many stored names are German words or abbreviations. Changing one alters what gets
            ' written. Cells already saved under the old string would then only be found if
            ' UserCellFromName still lists that old string.
            Case UserCells.FlowObject : Return "Flussobjekt"
            Case UserCells.Z : Return "Z"
            Case UserCells.Locked : Return "Gesperrt"
            Case UserCells.Filename : Return "Datei"
            Case UserCells.Typ : Return "Typ"
            Case UserCells.CollisionObject : Return "Collid"
            Case UserCells.AreaTxtVisible : Return "AreaTxt"
            Case UserCells.ZHeight : Return "Hoehe"
            Case UserCells.AreaLocked : Return "LockedA"
            Case UserCells.Group : Return "Gruppe"
            Case UserCells.Network : Return "Netzname"
            Case UserCells.FloorHeight : Return "Geschosshoehe"
            Case UserCells.FlowID : Return "FlussID"
            Case UserCells.OldHeight : Return "oldHeight"
            Case UserCells.OldWidth : Return "oldWidth"
            Case UserCells.OldLocPinX : Return "oldLocPinX"
            Case UserCells.OldLocPinY : Return "oldLocPinY"
            Case UserCells.CopyCutKey : Return "cck"
            Case UserCells.LinkToFileFile3D_LEGACY : Return "Datei0"
            Case UserCells.CustomAttributes : Return "Att"
            Case UserCells.CustomAttributesOfHeadOfGroup_LEGACY : Return "AttG"
            Case UserCells.FlowDivider : Return "flowDivider"
            Case UserCells.MaximumIntensity : Return "MaximumIntensity"
            Case UserCells.INTERNAL_SCALE : Return "INTERNAL_SCALE"
            Case UserCells.PAGE_SCALE : Return "PAGE_SCALE"
            Case UserCells.SCALE : Return "SCALE"
            Case UserCells.ProjectInformations : Return "Info"
            Case UserCells.TransparencyValueOfArea : Return "AreaTrans"
            Case UserCells.VersionUsedForWritingLayout : Return "Version"
            Case UserCells.ShadowVisible : Return "Shadow"
            Case UserCells.Hidden : Return "Hidden"
            Case UserCells.CaptionVisible : Return "Caption"
            Case UserCells.FlowInX : Return "FlowInX"
            Case UserCells.FlowOutX : Return "FlowOutX"
            Case UserCells.FlowInY : Return "FlowInY"
            Case UserCells.FlowOutY : Return "FlowOutY"
            Case UserCells.TemporaryWildCard_LEGACY : Return "Temp2D"
            Case UserCells.Pivot : Return "Schwenkwinkel"
            Case UserCells.FieldOfView : Return "FieldOfView"
            Case UserCells.PolygonGUID : Return "PolygonGUID"
            Case UserCells.PolygonNumber : Return "PolygonNumber"
            Case UserCells.TriggerSource_LEGACY : Return "TriggerSource"
            ' The saved names encode the direction as a digit: vertical is 0, horizontal is 1,
            ' free is 2. For example, Measure_horizontal_SinkShape is stored as
            ' "valvato_vistable_Measure_1_SinkShape". The enum names and the saved names must keep
            ' this same digit pairing in both functions.
            Case UserCells.valvato_vistable_Measure_vertical_ReferenceShape : Return "valvato_vistable_Measure_0_ReferenceShape"
            Case UserCells.valvato_vistable_Measure_vertical_SinkShape : Return "valvato_vistable_Measure_0_SinkShape"
            Case UserCells.valvato_vistable_Measure_horizontal_ReferenceShape : Return "valvato_vistable_Measure_1_ReferenceShape"
            Case UserCells.valvato_vistable_Measure_horizontal_SinkShape : Return "valvato_vistable_Measure_1_SinkShape"
            Case UserCells.valvato_vistable_Measure_free_ReferenceShape : Return "valvato_vistable_Measure_2_ReferenceShape"
            Case UserCells.valvato_vistable_Measure_free_SinkShape : Return "valvato_vistable_Measure_2_SinkShape"
            ' These two are written as exact names, but UserCellFromName recognises them by a
            ' substring test rather than by an exact case.
            Case UserCells.LayersVisible : Return "LayersVisible"
            Case UserCells.LayersLocked : Return "LayersLocked"
            Case UserCells.UniqueIdType : Return "UniqueIdType"
            Case UserCells.LegacyCadFileName_LEGACY : Return "LegacyCadFileName"

            Case UserCells.ExternalId : Return "externalID"

        End Select

        ' Reached only for _ERROR or for a value outside the enum, such as CType(999, UserCells).
        ' Callers get an empty string instead of an exception.
        Return ""
    End Function

    ''' <summary>
    ''' Reverse of UserCellName. It runs two substring tests first, then an exact Select over the
    ''' known spellings, and falls back to _ERROR. A name of Nothing throws a NullReferenceException
    ''' at the first Contains call, before the Select is reached.
    ''' </summary>
    Public Shared Function UserCellFromName(ByVal name As String) As UserCells
        ' String.Contains is ordinal and case-sensitive. Any name containing "LayersVisible", for
        ' example "LayersVisible_3", maps to LayersVisible, but "layersvisible" does not match.
        ' Because this test runs first, a name containing both layer words resolves to
        ' LayersVisible.
        If Name.Contains("LayersVisible") Then Return UserCells.LayersVisible
        If Name.Contains("LayersLocked") Then Return UserCells.LayersLocked
        ' Several spellings may lead to one kind, but UserCellName writes only one of them back.
        ' For example, a cell read as "FlussiD" maps to FlowID and is written again as "FlussID".
        Select Case name

            Case "PictureData" : Return UserCells.PictureData
            Case "FlowsLogix" : Return UserCells.FlowsLogix

            Case "Valvato_Vistable_Replace_Surrogates" : Return UserCells.Valvato_Vistable_Replace_Surrogates
            Case "hideObjectCaption" : Return UserCells.hideObjectCaption

            Case "dataBaseIsPlatin" : Return UserCells.dataBaseIsPlatin
            Case "dxEdge" : Return UserCells.dxEdge_LEGACY
            Case "dyEdge" : Return UserCells.dyEdge_LEGACY
            Case "OriginalColor" : Return UserCells.OriginalColor
            Case "OriginalTransparency" : Return UserCells.OriginalTransparency
            Case "Marked" : Return UserCells.Marked
            Case "VMajor" : Return UserCells.VMajor_LEGACY
            Case "VMinor" : Return UserCells.VMinor_LEGACY
            Case "VRevision" : Return UserCells.VRevision_LEGACY
            Case "LargeIds" : Return UserCells.LargeIds
            Case "modulChilds" : Return UserCells.ModuleChilds_LEGACY
            Case "srcUID" : Return UserCells.CopyCutSourceUid
            Case "Intensity" : Return UserCells.Intensity_LEGACY
            Case "TransportationTypeToNetwork" : Return UserCells.TransportationTypeToNetwork_LEGACY
            Case "Valvato_Vistable_Touch_CAD2Shape_VrmlFilename" : Return UserCells.Cad2ShapeVrmlFileName
            Case "Valvato_Vistable_Touch_CAD2Shape_VrmlData" : Return UserCells.Cad2ShapeVrmlData
            Case "Valvato_Vistable_Touch_CAD2Shape_CADFilename" : Return UserCells.Cad2ShapeCadFileName
            Case "Valvato_Vistable_Touch_CAD2Shape_CADData" : Return UserCells.Cad2ShapeCadData
            Case "Valvato_Vistable_Touch_CAD2Shape_LinesCount" : Return UserCells.Cad2ShapeLinesCount
            Case "Valvato_Vistable_Touch_CAD2Shape_InitialScaleFactor" : Return UserCells.Cad2ShapeInitialScaleFactor
            Case "Valvato_Vistable_Touch_CAD2Shape_InitialHeight" : Return UserCells.Cad2ShapeInitialHeight
            Case "Valvato_Vistable_Touch_CAD2Shape_InitialWidth" : Return UserCells.Cad2ShapeInitialWidth
            Case "boss" : Return UserCells.GroupBossSaved
            ' Listing "cameras" and "Cameras" as separate cases has the same effect as one
            ' comma-separated case. Both return Cameras.
            Case "cameras" : Return UserCells.Cameras
            Case "Cameras" : Return UserCells.Cameras
            Case "viewports" : Return UserCells.Viewports
            Case "Viewports" : Return UserCells.Viewports
            Case "flows" : Return UserCells.Flows
            Case "Flows" : Return UserCells.Flows
            ' The comma lists give the exact spellings accepted for one kind. A variant that is
            ' not listed, such as "GESCHOSSHOEHE", is not among them.
            Case "geschosshoehe", "Geschosshoehe" : Return UserCells.FloorHeight
            Case "flussid", "flussId", "Flussid", "FlussiD", "FlussID" : Return UserCells.FlowID
            Case "skalx", "skalX", "SkalX" : Return UserCells.SkalX_LEGACY
            Case "skaly", "skalY", "SkalY" : Return UserCells.SkalY_LEGACY
            Case "skalz", "skalZ", "SkalZ" : Return UserCells.SkalZ_LEGACY
            Case "flussobjekt", "Flussobjekt" : Return UserCells.FlowObject
            Case "z", "Z" : Return UserCells.Z
            Case "gesperrt", "Gesperrt" : Return UserCells.Locked
            Case "datei", "Datei" : Return UserCells.Filename
            Case "typ", "Typ" : Return UserCells.Typ
            Case "collid", "Collid" : Return UserCells.CollisionObject
            Case "areatxt", "AreaTxt" : Return UserCells.AreaTxtVisible
            Case "hoehe", "Hoehe" : Return UserCells.ZHeight
            Case "lockeda", "lockedA", "LockedA" : Return UserCells.AreaLocked
            Case "gruppe", "Gruppe" : Return UserCells.Group
            Case "netzname", "Netzname" : Return UserCells.Network
            Case "oldwidth", "oldWidth" : Return UserCells.OldWidth
            Case "oldheight", "oldHeight" : Return UserCells.OldHeight
            Case "oldlocpinx", "oldLocPinX" : Return UserCells.OldLocPinX
            Case "oldlocpiny", "oldLocPinY" : Return UserCells.OldLocPinY
            Case "cck" : Return UserCells.CopyCutKey
            ' Matching is on whole strings, so "Datei0" and "Datei" never catch each other's
            ' cells, unlike the substring tests above the Select.
            Case "datei0", "Datei0" : Return UserCells.LinkToFileFile3D_LEGACY
            Case "attg", "AttG" : Return UserCells.CustomAttributesOfHeadOfGroup_LEGACY
            Case "att", "Att" : Return UserCells.CustomAttributes
            Case "flowdivider", "flowDivider" : Return UserCells.FlowDivider
            Case "maximumintensity", "MaximumIntensity" : Return UserCells.MaximumIntensity
            Case "internal_scale", "INTERNAL_SCALE" : Return UserCells.INTERNAL_SCALE
            Case "page_scale", "PAGE_SCALE" : Return UserCells.PAGE_SCALE
            Case "scale", "SCALE" : Return UserCells.SCALE
            Case "info", "Info" : Return UserCells.ProjectInformations
            Case "areatrans", "AreaTrans" : Return UserCells.TransparencyValueOfArea
            Case "version", "Version" : Return UserCells.VersionUsedForWritingLayout
            Case "shadow", "Shadow" : Return UserCells.ShadowVisible
            Case "hidden", "Hidden" : Return UserCells.Hidden
            Case "caption", "Caption" : Return UserCells.CaptionVisible
            Case "flowinx", "FlowInX" : Return UserCells.FlowInX
            Case "flowoutx", "FlowOutX" : Return UserCells.FlowOutX
            Case "flowiny", "FlowInY" : Return UserCells.FlowInY
            Case "flowouty", "FlowOutY" : Return UserCells.FlowOutY
            ' Both listed spellings end in a capital D, so the lower-case-first variant here is
            ' "temp2D".
            Case "temp2D", "Temp2D" : Return UserCells.TemporaryWildCard_LEGACY ' LEGACY -> nicht mehr benutzen; nur für Rueckwaertskompatiblitaet
            Case "schwenkwinkel", "Schwenkwinkel" : Return UserCells.Pivot
            Case "fieldofview", "FieldOfView" : Return UserCells.FieldOfView
            Case "polygonguid", "PolygonGUID" : Return UserCells.PolygonGUID
            Case "polygonnumber", "PolygonNumber" : Return UserCells.PolygonNumber
            Case "triggersource", "TriggerSource" : Return UserCells.TriggerSource_LEGACY
            ' The stored measure names use the direction digit, and each maps back to its
            ' word-named kind. "valvato_vistable_Measure_2_SinkShape" gives
            ' valvato_vistable_Measure_free_SinkShape.
            Case "valvato_vistable_Measure_0_ReferenceShape" : Return UserCells.valvato_vistable_Measure_vertical_ReferenceShape
            Case "valvato_vistable_Measure_0_SinkShape" : Return UserCells.valvato_vistable_Measure_vertical_SinkShape
            Case "valvato_vistable_Measure_1_ReferenceShape" : Return UserCells.valvato_vistable_Measure_horizontal_ReferenceShape
            Case "valvato_vistable_Measure_1_SinkShape" : Return UserCells.valvato_vistable_Measure_horizontal_SinkShape
            Case "valvato_vistable_Measure_2_ReferenceShape" : Return UserCells.valvato_vistable_Measure_free_ReferenceShape
            Case "valvato_vistable_Measure_2_SinkShape" : Return UserCells.valvato_vistable_Measure_free_SinkShape
            ' These last three kinds are matched in a single spelling only, the same one
            ' UserCellName writes.
            Case "UniqueIdType" : Return UserCells.UniqueIdType
            Case "LegacyCadFileName" : Return UserCells.LegacyCadFileName_LEGACY
            Case "externalID" : Return UserCells.ExternalId
            ' Any name without a case ends here. That includes an enum member's own name where it
            ' differs from the stored name: "FlowObject" gives _ERROR because the stored name is
            ' "Flussobjekt".
            Case Else : Return UserCells._ERROR
        End Select
    End Function
End Class
