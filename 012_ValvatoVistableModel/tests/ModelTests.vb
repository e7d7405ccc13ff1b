Imports Valvato.Vistable.Model
Imports Valvato.Vistable.TypeLibrary
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes
Imports Valvato.Vistable.TypeLibrary.Messages3D
Imports Valvato.Vistable.TypeLibrary.Models
Imports Valvato.Vistable.TypeLibrary.Primitives

''' <summary>
''' ShapeProxy's default values are the values the first test expects back, so changing a default
''' changes what those asserts must read.
''' </summary>
Public Class ModelTests

    ''' <summary>A shape as a drawing host hands it to the model.</summary>
    Private Class ShapeProxy
        Implements IEngineProxy, ILegacyVisioProxy
        ''' <summary>
        ''' Each ShapeProxy gets its own Guid, and the first test compares the object's Guid with it
        ''' to show that identity is taken from the proxy.
        ''' </summary>
        Public Property Guid As Guid = Guid.NewGuid() Implements IEngineProxy.Guid
        Public Property VistableType As String = "Unbekannt" Implements IEngineProxy.VistableType
        ''' <summary>
        ''' The setter drops the value, and no test reads back the object the engine would be told
        ''' about.
        ''' </summary>
        Public WriteOnly Property LayoutObject As ILayoutObject Implements IEngineProxy.LayoutObject
            Set(value As ILayoutObject)
            End Set
        End Property
        Public Property Color2D As String Implements IEngineProxy.Color2D
        ''' <summary>
        ''' The first test reads this layer back through Layer, and UseProxy is true there, so the
        ''' getter reads it from the proxy.
        ''' </summary>
        Public Property Layer As ILayer = New LayerImplementation("Objekte") Implements IEngineProxy.Layer
        Public Property PosX As Integer Implements IEngineProxy.PosX
        Public Property PosY As Integer Implements IEngineProxy.PosY
        Public Property PosZ As Integer Implements IEngineProxy.PosZ
        Public Property Angle As Double Implements IEngineProxy.Angle
        Public Property Width As Integer Implements IEngineProxy.Width
        Public Property Length As Integer Implements IEngineProxy.Length
        Public Property zHeight As Integer Implements IEngineProxy.zHeight
        Public Property Area As Decimal Implements IEngineProxy.Area
        Public Property IsAreaLocked As Boolean Implements IEngineProxy.IsAreaLocked
        Public Property IsFlowMember As Boolean Implements IEngineProxy.IsFlowMember
        Public Property Name As String = "Press" Implements IEngineProxy.Name
        Public Property FontSize As Decimal Implements IEngineProxy.FontSize
        Public Property ShowAreaLabel As Boolean Implements IEngineProxy.ShowAreaLabel
        Public Property ShowLabel As Boolean Implements IEngineProxy.ShowLabel
        Public Sub Lock() Implements IEngineProxy.Lock
        End Sub
        Public Sub Unlock() Implements IEngineProxy.Unlock
        End Sub
        Public Property Transparent As Boolean Implements IEngineProxy.Transparent
        Public Property Shadow As Boolean Implements IEngineProxy.Shadow
        Public Property Visible As Boolean Implements IEngineProxy.Visible
        Public Property Text As String Implements IEngineProxy.Text
        Public Property Notify3D As Boolean Implements IEngineProxy.Notify3D
        Public Sub AreaTypeChanged() Implements IEngineProxy.AreaTypeChanged
        End Sub
        Public Sub Delete() Implements IEngineProxy.Delete
        End Sub
        Public Sub AttributesChanged() Implements IEngineProxy.AttributesChanged
        End Sub
        Public Property AreaType As String = "Produktion" Implements ILegacyVisioProxy.AreaType
        Public Property Attributes As New Dictionary(Of String, ILayoutObjectAttribute) Implements ILegacyVisioProxy.Attributes
        Public Property FlowPointInRelative As Position Implements ILegacyVisioProxy.FlowPointInRelative
        Public Property FlowPointOutRelative As Position Implements ILegacyVisioProxy.FlowPointOutRelative
        Public Property IsCollisionObject As Boolean Implements ILegacyVisioProxy.IsCollisionObject
        Public Property IsFlowObject As Boolean = True Implements ILegacyVisioProxy.IsFlowObject
        ''' <summary>
        ''' True so that IsLocked, which starts as Nothing, becomes True in
        ''' RetrieveLegacyDataFromProxy; that method copies it only while the object has no value of
        ''' its own.
        ''' </summary>
        Public Property IsLocked As Boolean = True Implements ILegacyVisioProxy.IsLocked
        Public Property NetworkName As String Implements ILegacyVisioProxy.NetworkName
        ''' <summary>
        ''' PosZ, zHeight, ShowLabel and ShowAreaLabel exist on both interfaces, so the legacy ones
        ''' get their own property names and are tied to ILegacyVisioProxy by the Implements clause;
        ''' they hold values separate from the IEngineProxy ones.
        ''' </summary>
        Public Property LegacyPosZ As Integer Implements ILegacyVisioProxy.PosZ
        Public Property LegacyZHeight As Integer Implements ILegacyVisioProxy.zHeight
        Public Property Shadow3D As Boolean Implements ILegacyVisioProxy.Shadow3D
        Public Property Transparent3D As Boolean Implements ILegacyVisioProxy.Transparent3D
        Public Property Visible3D As Boolean Implements ILegacyVisioProxy.Visible3D
        Public Property PathTo3DFile As String = "press.wrl" Implements ILegacyVisioProxy.PathTo3DFile
        Public Property VerticesRelative As List(Of Position) Implements ILegacyVisioProxy.VerticesRelative
        Public Property ImagePath As String Implements ILegacyVisioProxy.ImagePath
        Public Property Pitch As Double Implements ILegacyVisioProxy.Pitch
        Public Property LegacyShowLabel As Boolean Implements ILegacyVisioProxy.ShowLabel
        Public Property LegacyShowAreaLabel As Boolean Implements ILegacyVisioProxy.ShowAreaLabel
        Public Property SafetyOldWidth As Single Implements ILegacyVisioProxy.SafetyOldWidth
        Public Property SafetyOldHeight As Single Implements ILegacyVisioProxy.SafetyOldHeight
    End Class

    <Fact>
    Public Sub LayoutObjectFilledFromProxyRotatesFlowPoints()
        Dim p As New ShapeProxy With {.PosX = 1000, .PosY = 2000, .Angle = 90, .Width = 200, .Length = 100,
            .FlowPointInRelative = New Position(0.5, 0), .FlowPointOutRelative = New Position(0, 0.5)}
        ' A proxy is given, so the values checked below are read from p rather than set on the
        ' object.
        Dim lo As New PhysicalLayoutObject(p)
        ' Needed before the IsLocked assert; it casts Proxy to ILegacyVisioProxy, which ShapeProxy
        ' implements.
        lo.RetrieveLegacyDataFromProxy()
        Assert.Equal(p.Guid, lo.Guid)
        Assert.Equal("Unbekannt", lo.VistableType)
        Assert.Equal("Press", lo.Name)
        Assert.Equal("Objekte", lo.Layer.Name)
        Assert.Equal(True, lo.IsLocked)
        Assert.Equal("Produktion", lo.AreaType)
        Assert.Equal("press.wrl", lo.Files.Single().Path)
        ' The expected points match relative offsets scaled by Width and Length and turned by the
        ' 90 degree Angle: in (0.5, 0) gives 0.5 × 200 = 100 along X, which is turned to +100 in
        ' Y, so (1000, 2100); out (0, 0.5) gives 0.5 × 100 = 50 along Y, which is turned to −50 in
        ' X, so (950, 2000).
        Assert.Equal(1000.0, lo.FlowPointIn.X.Value, 6)
        Assert.Equal(2100.0, lo.FlowPointIn.Y.Value, 6)
        Assert.Equal(950.0, lo.FlowPointOut.X.Value, 6)
        Assert.Equal(2000.0, lo.FlowPointOut.Y.Value, 6)
        ' out-of-range relative points fall back to the centre
        lo.FlowPointInRelative = New Position(0.7, 0)
        Assert.True(lo.FlowPointInRelative = New Position(0, 0))
        ' a plain read before the legacy retrieval stores the centre, so the drawing's point is not taken
        Dim early As New PhysicalLayoutObject(p)
        Assert.True(early.FlowPointInRelative = New Position(0, 0))
        early.RetrieveLegacyDataFromProxy()
        Assert.True(early.FlowPointInRelative = New Position(0, 0))
        ' The out point was not read before the retrieval, so it still comes from the proxy's (0,
        ' 0.5).
        Assert.True(early.FlowPointOutRelative = New Position(0, 0.5))
    End Sub

    <Fact>
    Public Sub CopyPropertiesFromMaster()
        ' zHeight 0 and OffsetPosZ 20 set up the asserts below: PosZ is taken from OffsetPosZ, and
        ' the zero master height arrives on the target as 10, not 0.
        Dim m As New Master(Guid.NewGuid(), "Unbekannt") With {.Name = "Lathe", .Width = 300, .Length = 400, .zHeight = 0, .OffsetPosZ = 20, .Visible = True}
        Dim target As New PhysicalLayoutObject(Guid.NewGuid(), "Unbekannt") With {.Width = 1, .Length = 2}
        ' Copies name, size and visibility from the master and records the master's Guid as
        ' MasterId.
        Utils.CopyProperties(m, target)
        Assert.Equal("Lathe", target.Name)
        Assert.Equal(m.Guid, target.MasterId)
        Assert.Equal(20, target.PosZ)
        Assert.Equal(10D, target.zHeight)
        Assert.Equal(300, target.Width)
        Assert.Equal(True, target.Visible)
        Dim keep As New PhysicalLayoutObject(Guid.NewGuid(), "Unbekannt") With {.Width = 1, .Length = 2, .zHeight = 5}
        ' With both keep flags set, Width must stay at 1 and zHeight at 5.
        Utils.CopyProperties(m, keep, keepWidthAndHeight:=True, keepZHeight:=True)
        Assert.Equal(1, keep.Width)
        Assert.Equal(5D, keep.zHeight)
    End Sub

    <Fact>
    Public Sub VrMessageRoundTrip()
        Dim lo As New PhysicalLayoutObject(Guid.NewGuid(), "Unbekannt") With {.Name = "Press", .PosX = 5}
        Dim msg As New VRClientCommunicationObject() With {.Command = Commands.FLAG_OBJECT_RENAME, .DTO = lo}
        ' SerializeForTransfer is read as a property, and its text must end in a form feed.
        Dim text = msg.SerializeForTransfer
        Assert.EndsWith(vbFormFeed, text)
        ' The trailing form feed is cut off before BuildUp, so the parser is given only the
        ' message text.
        Dim back = VRClientCommunicationObject.BuildUp(text.TrimEnd(vbFormFeed.ToCharArray()))
        Assert.Equal(Commands.FLAG_OBJECT_RENAME, back.Command)
        ' The DTO comes back as a PhysicalLayoutObject that keeps its Guid, Name and PosX.
        Dim lo2 = CType(back.DTO, PhysicalLayoutObject)
        Assert.Equal(lo.Guid, lo2.Guid)
        Assert.Equal("Press", lo2.Name)
        Assert.Equal(5, lo2.PosX)
    End Sub

    <Fact>
    Public Sub LayoutDtoSavesAndLoads()
        ' A new Guid per run keeps the file apart from other runs, and the file is deleted at the
        ' end.
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".xml")
        Dim dto As New LayoutDTO(file)
        ' Only a and the edge go into Objects, and b is reached only through the edge;
        ' OverallObjectCount counts the top-level collection, so it is 2.
        Dim a As New NetworkNode(Guid.NewGuid(), "KNOTEN") With {.NetworkName = "N1"}
        Dim b As New NetworkNode(Guid.NewGuid(), "KNOTEN")
        dto.Objects.Add(a)
        dto.Objects.Add(New NetworkEdge(a, b, "N1", Guid.NewGuid(), "KANTE"))
        ' AddLayer puts a new LayerImplementation into Layers, which is written along with the
        ' objects.
        dto.AddLayer("Netz")
        dto.Save()
        Dim back As New LayoutDTO(file)
        ' Load reads the file through a new serializer and replaces back's collections with the
        ' ones it read.
        back.Load()
        Assert.Equal(2, back.OverallObjectCount)
        Assert.Equal("N1", back.Objects.OfType(Of NetworkNode).Single().NetworkName)
        Assert.Equal("Netz", back.Layers.Single().Name)
        Dim err As String = ""
        ' An empty text returns before any parsing: it sets the message and leaves the loaded
        ' objects in place.
        back.LoadFromString("", err)
        Assert.NotEqual("", err)
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub SavedLayoutKeepsEdgeEndsCameraRotationAndNodeLayer()
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".xml")
        Dim dto As New LayoutDTO(file)
        ' NetworkNode writes an empty text where the layer goes, so this layer is not expected to
        ' come back from the file.
        Dim a As New NetworkNode(Guid.NewGuid(), "KNOTEN") With {.Layer = New LayerImplementation("Netz")}
        Dim b As New NetworkNode(Guid.NewGuid(), "KNOTEN")
        dto.Objects.Add(New NetworkEdge(a, b, "N1", Guid.NewGuid(), "KANTE"))
        dto.Objects.Add(New LayoutCamera() With {.Rotation = Math.PI / 4})
        dto.Save()
        ' Writing must not change the node in memory, so a keeps its layer after Save.
        Assert.Equal("Netz", a.Layer.Name)
        Dim back As New LayoutDTO(file)
        back.Load()
        ' Saving the loaded layout again checks that what was read can be written back.
        back.Save()
        Dim edge = back.Objects.OfType(Of NetworkEdge).Single()
        ' The edge keeps its ends as the Guids of a and b, even though b itself was never added to
        ' Objects.
        Assert.Equal({a.Guid, b.Guid}, {edge.SourceGuid, edge.TargetGuid})
        ' CopyToNew writes and reads the edge back under a new Guid, and the source end must
        ' survive that.
        Assert.Equal(a.Guid, CType(edge.CopyToNew(), NetworkEdge).SourceGuid)
        ' The values are compared exactly, so the Double must come through save, load and the
        ' second save unchanged.
        Assert.Equal(Math.PI / 4, back.Objects.OfType(Of LayoutCamera).Single().Rotation)
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub AngleSetWithoutProxyAndVisibleUnsetWithProxy()
        ' Without a proxy UseProxy is false, so the angle read back is the one set here.
        Dim lo As New PhysicalLayoutObject(Guid.NewGuid(), "Unbekannt") With {.Angle = 90}
        Assert.Equal(90.0, lo.Angle)
        ' ShapeProxy's Visible is a plain Boolean, yet setting Nothing on the object must read
        ' back as Nothing.
        Dim withProxy As New PhysicalLayoutObject(New ShapeProxy()) With {.Visible = Nothing}
        Assert.Null(withProxy.Visible)
    End Sub

End Class
