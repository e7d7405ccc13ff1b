'''<summary>Available Buttonactions in the static menu region</summary>
Public NotInheritable Class ButtonAction
    ''' <summary>
    ''' Every field below holds a distinct string, checked across the whole list. The private
    ''' constructor stops callers from creating more instances. So = separates any two fields and
    ''' gives the same answer as Is on them.
    ''' </summary>
    Public Shared ReadOnly UnSpecified As New ButtonAction("")
    Public Shared ReadOnly Align As New ButtonAction("ALIGN")
    Public Shared ReadOnly AreaImport As New ButtonAction("AREAIMPORT")
    Public Shared ReadOnly Background As New ButtonAction("BACKGROUND")
    Public Shared ReadOnly BothDirections As New ButtonAction("BOTH")
    ''' <summary>
    ''' The stored string need not match the field name: CameraConfiguration yields CAMERACENTER,
    ''' and Grid, Launch3D, AreaFootprint and several others differ likewise. Code that matches on
    ''' ToString must therefore use the string, not the field name.
    ''' </summary>
    Public Shared ReadOnly CameraConfiguration As New ButtonAction("CAMERACENTER")
    Public Shared ReadOnly Close As New ButtonAction("CLOSE")
    Public Shared ReadOnly Color As New ButtonAction("COLOR")
    Public Shared ReadOnly ConnectNodes As New ButtonAction("CONNODES")
    Public Shared ReadOnly Copy As New ButtonAction("COPY")
    Public Shared ReadOnly DeleteEdge As New ButtonAction("DELEDGE")
    Public Shared ReadOnly Delete As New ButtonAction("DELETE")
    Public Shared ReadOnly DxfProperty As New ButtonAction("DXFPROPERTY")
    Public Shared ReadOnly SelectNetwork As New ButtonAction("SELECTNET")
    Public Shared ReadOnly DeleteNetwork As New ButtonAction("DELNET")
    Public Shared ReadOnly DistanceIntensityChart As New ButtonAction("DI")
    Public Shared ReadOnly Export As New ButtonAction("EXPORT")
    Public Shared ReadOnly Find As New ButtonAction("FIND")
    Public Shared ReadOnly FindCamera As New ButtonAction("FINDCAM")
    Public Shared ReadOnly FinishNetwork As New ButtonAction("FINISHNET")
    ''' <summary>
    ''' FloorDown and FloorUp store FLOORMINUS and FLOORPLUS, the same MINUS/PLUS pattern that
    ''' ZoomOut and ZoomIn use further down.
    ''' </summary>
    Public Shared ReadOnly FloorDown As New ButtonAction("FLOORMINUS")
    Public Shared ReadOnly FloorUp As New ButtonAction("FLOORPLUS")
    Public Shared ReadOnly ForeGround As New ButtonAction("FOREGROUND")
    Public Shared ReadOnly Gauge As New ButtonAction("GAUGE")
    Public Shared ReadOnly Group As New ButtonAction("GROUP")
    Public Shared ReadOnly Help As New ButtonAction("HELP")
    Public Shared ReadOnly Import As New ButtonAction("IMPORT")
    Public Shared ReadOnly Layers As New ButtonAction("LAYERS")
    Public Shared ReadOnly LayoutValidation As New ButtonAction("LAYOUTVAL")
    Public Shared ReadOnly LoadCameraPosition As New ButtonAction("LOADPOS")
    Public Shared ReadOnly LoadView As New ButtonAction("LOADVIEW")
    Public Shared ReadOnly Lock As New ButtonAction("LOCK")
    Public Shared ReadOnly Dimensioning As New ButtonAction("DIMENSIONING")
    Public Shared ReadOnly ListOfEquipment As New ButtonAction("LOE")
    ''' <summary>
    ''' The five PMEASURE strings share a prefix, but = compares whole strings, so PMEASURE never
    ''' matches PMEASURESTOP or the others.
    ''' </summary>
    Public Shared ReadOnly PermanentMeasure As New ButtonAction("PMEASURE")
    Public Shared ReadOnly PermanentMeasureStop As New ButtonAction("PMEASURESTOP")
    Public Shared ReadOnly PermanentMeasureVertical As New ButtonAction("PMEASUREVERT")
    Public Shared ReadOnly PermanentMeasureHorizontal As New ButtonAction("PMEASUREHORZ")
    Public Shared ReadOnly PermanentMeasureFree As New ButtonAction("PMEASUREFREE")
    Public Shared ReadOnly CreateDimensionShapes As New ButtonAction("CREATEDIMENSIONSHAPES")
    Public Shared ReadOnly StopDimensioning As New ButtonAction("STOPDIMENSIONING")
    ''' <summary>
    ''' MARKUP, MARKUPSTOP and MARKUPERASE are likewise kept apart only by whole-string comparison.
    ''' </summary>
    Public Shared ReadOnly Markup As New ButtonAction("MARKUP")
    Public Shared ReadOnly MarkupStop As New ButtonAction("MARKUPSTOP")
    Public Shared ReadOnly MarkupErase As New ButtonAction("MARKUPERASE")
    Public Shared ReadOnly NetworkLoadSankey As New ButtonAction("NETLOAD")
    Public Shared ReadOnly Materialflow As New ButtonAction("MATERIALFLOW")
    ''' <summary>
    ''' NET is also a prefix of NETLOAD and NETPROPERTY, and whole-string comparison keeps all three
    ''' distinct.
    ''' </summary>
    Public Shared ReadOnly Network As New ButtonAction("NET")
    Public Shared ReadOnly NetworkProperty As New ButtonAction("NETPROPERTY")
    Public Shared ReadOnly ObjectLabels As New ButtonAction("OBJECTMARKING")
    ''' <summary>
    ''' ObjectArray and ObjectArrayFinish store OBJPULK and OBJPULKFINISH, another prefix pair that
    ''' only whole-string comparison keeps apart.
    ''' </summary>
    Public Shared ReadOnly ObjectArray As New ButtonAction("OBJPULK")
    Public Shared ReadOnly ObjectArrayFinish As New ButtonAction("OBJPULKFINISH")
    Public Shared ReadOnly Print As New ButtonAction("PRINT")
    Public Shared ReadOnly Properties As New ButtonAction("PROPERTY")
    Public Shared ReadOnly Grid As New ButtonAction("RASTER")
    Public Shared ReadOnly Replace As New ButtonAction("REPLACE")
    ''' <summary>
    ''' The stored text is SAFTYAREAS as written, so code matching a string against this field must
    ''' use that exact spelling.
    ''' </summary>
    Public Shared ReadOnly SafetyDistance As New ButtonAction("SAFTYAREAS")
    Public Shared ReadOnly Sankey As New ButtonAction("SANKEY")
    Public Shared ReadOnly SaveCameraPosition As New ButtonAction("SAVEPOS")
    Public Shared ReadOnly SaveView As New ButtonAction("SAVEVIEW")
    Public Shared ReadOnly ManageViews As New ButtonAction("MANAGEVIEWS")
    Public Shared ReadOnly Settings As New ButtonAction("SETTINGS")
    Public Shared ReadOnly SingleDirection As New ButtonAction("SINGLE")
    Public Shared ReadOnly Snap As New ButtonAction("SNAP")
	Public Shared ReadOnly SplitEdge as new ButtonAction("SPLITEDGE")
    Public Shared ReadOnly Launch3D As New ButtonAction("START3D")
    Public Shared ReadOnly StartNetwork As New ButtonAction("STARTNET")
    Public Shared ReadOnly Structuring As New ButtonAction("STRUCTURE")
    Public Shared ReadOnly Ungroup As New ButtonAction("UNGROUP")
    Public Shared ReadOnly Unlock As New ButtonAction("UNLOCK")
    Public Shared ReadOnly Windows As New ButtonAction("WINDOWS")
    Public Shared ReadOnly ZPosition As New ButtonAction("ZPOSITION")
    Public Shared ReadOnly AddPoint As New ButtonAction("ADDPOINT")
    Public Shared ReadOnly DeletePoint As New ButtonAction("DELPOINT")
    Public Shared ReadOnly CreateModule As New ButtonAction("MODULE")
    Public Shared ReadOnly AreaFootprint As New ButtonAction("AREAVAL")
    Public Shared ReadOnly RemotePlanning As New ButtonAction("REMOTEPLANNING")
    Public Shared readonly Pan as new ButtonAction ("PAN")
    Public Shared readonly MultiSelection as new ButtonAction ("MULTISELECTION")
    ''' <summary>
    ''' SingleSelection stores SELECTION, not SINGLESELECTION, while MultiSelection stores
    ''' MULTISELECTION.
    ''' </summary>
    Public Shared readonly SingleSelection as new ButtonAction ("SELECTION")
    Public Shared readonly Undo as new ButtonAction ("UNDO")
    Public Shared readonly Redo as new ButtonAction ("REDO")
    Public Shared readonly Move as new ButtonAction ("MOVE")
    Public Shared readonly ZoomIn as new ButtonAction("ZOOMPLUS")
    Public Shared readonly ZoomOut as new ButtonAction("ZOOMMINUS")
    Public Shared readonly Rotate as new ButtonAction("ROTATE")
    Public Shared readonly SetCameraPosition as new ButtonAction("POSITIONCAM")
    Public Shared readonly System as new ButtonAction("SYSTEM")
    Public Shared readonly Camera as new ButtonAction("CAMERA")
    Public Shared readonly Views as new ButtonAction("VIEWS")
    Public Shared readonly Planing as new ButtonAction("PLANING")
    Public Shared readonly FlowSettings as new ButtonAction("FLOWSETTINGS")
    Public Shared ReadOnly PlaceHolder As New ButtonAction("PLACEHOLDER")
	
    ''' <summary>
    ''' The name is the whole identity of an instance: ToString returns it and both operators
    ''' compare it. It is assigned once, in the constructor.
    ''' </summary>
    Private ReadOnly _name As String

    ''' <summary>
    ''' Private on a NotInheritable class, so the shared fields above are the only instances. Their
    ''' initializers run when the class is first used.
    ''' </summary>
    Private Sub New(name As String)
        _name = name
    End Sub

    Public Overrides Function ToString() As String
        Return _name
    End Function

    ''' <summary>
    ''' Two references are equal when their names match by VB string comparison, and Select Case on
    ''' a ButtonAction goes through this operator. Both operands must be non-Nothing, since ToString
    ''' is called on each; use Is to test for Nothing.
    ''' </summary>
    Public Shared Operator =(im1 As ButtonAction, im2 As ButtonAction) As Boolean
        Return im1.ToString() = im2.ToString()
    End Operator

    ''' <summary>
    ''' Negates the string comparison directly rather than calling =, and has the same non-Nothing
    ''' requirement, so keep the two operators consistent when either changes.
    ''' </summary>
    Public Shared Operator <>(im1 As ButtonAction, im2 As ButtonAction) As Boolean
        Return im1.ToString() <> im2.ToString()
    End Operator
End Class
