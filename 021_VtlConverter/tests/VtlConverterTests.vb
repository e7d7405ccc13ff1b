''' <summary>
''' The converter's run on a .vtl made with the Visio stand-in and 012's layout objects, up to the
''' Eyeshot licence call (which the stand-in refuses), and the steps behind it tried directly.
''' Every run uses -batch: FailWithCode would reach WPF's Application, which Mono lacks.
''' </summary>
Public Class VtlConverterTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test works in its own fresh temporary
    ''' folder.
    ''' </summary>
    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "vtlc-" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' Fixed per instance so that VsdXml, MakeVtl and the assertions all refer to the same objects.
    ''' </summary>
    Private ReadOnly gArea, gMachine, gText, gDim, gNode1, gNode2, gEdge As Guid

    Public Sub New()
        gArea = Guid.NewGuid : gMachine = Guid.NewGuid : gText = Guid.NewGuid : gDim = Guid.NewGuid
        gNode1 = Guid.NewGuid : gNode2 = Guid.NewGuid : gEdge = Guid.NewGuid
        ' The repository provider re-reads the settings file, so the file points the settings here.
        Dim settingsFile = Valvato.Core.PublicSettingsProperty.SettingsFile
        Directory.CreateDirectory(Path.GetDirectoryName(settingsFile))
        File.WriteAllText(settingsFile, $"<PublicSettingsProperty><VttAppDataPath>{_dir}</VttAppDataPath><LoggingPath>{_dir}/log</LoggingPath><LocalModelRepoPath>{_dir}/models</LocalModelRepoPath></PublicSettingsProperty>")
        ' Reset makes the settings be read again from the file just written, so VttAppDataPath,
        ' LoggingPath and LocalModelRepoPath all point under _dir.
        Valvato.Core.PublicSettingsProperty.Reset()
        ' Created up front because RunLog lists this folder before the converter has written
        ' anything.
        Directory.CreateDirectory(Valvato.Core.PublicSettingsProperty.Settings.LoggingPath)
    End Sub

    ''' <summary>
    ''' Builds a Shape element from cells given as "N=F" pairs joined by "|", each split at its
    ''' first "=" only. "PinX=5" gives F="5" V="5"; "FillForegnd=RGB(0,0,255)" gives V="0"; a quoted
    ''' value also gets an S attribute with the quotes removed.
    ''' </summary>
    Private Shared Function Sh(id As Integer, name As String, uid As Guid, layer As String, cells As String, Optional extra As String = "") As String
        ' In the interpolated string, "{{{" yields a literal "{" before the Guid, so UniqueID
        ' reads as "{GUID}" in upper case, the same form Braced produces.
        Dim xml = $"<Shape ID=""{id}"" Type=""1"" Name=""{name}"" UniqueID=""{{{uid.ToString.ToUpper}}}"" Layers=""{layer}"" {extra}>"
        For Each p In cells.Split("|"c).Select(Function(c) c.Split(New Char() {"="c}, 2))
            Dim text = If(p(1).StartsWith("&quot;"), $" S=""{p(1).Replace("&quot;", "")}""", "")
            xml &= $"<Cell N=""{p(0)}"" F=""{p(1)}"" V=""{If(IsNumeric(p(1)), p(1), "0")}""{text}/>"
        Next
        Return xml & "</Shape>"
    End Function

    Private Function Braced(g As Guid) As String
        Return "{" & g.ToString.ToUpper & "}"
    End Function

    ''' <summary>A page with an area, a machine, a text field, a dimensioning (Bemaßung) and a network of two nodes and an edge (Netz).</summary>
    Private Function VsdXml() As String
        ' Shared by both nodes and the edge: the network name "Strom", which
        ' ConvertNetworks_MakesNodesAndTheEdgeBetweenThem checks, and a blue fill.
        Dim net = "User.netzname=&quot;Strom&quot;|FillForegnd=RGB(0,0,255)"
        Return "<VisioDocument><Page Name=""Seite-1""><PageSheet><Cell N=""xgridspacing"" F=""0.5"" V=""0.5""/><Cell N=""copyright"" F=""0"" V=""0""/>" &
            "<Cell N=""pagewidth"" F=""40"" V=""40""/><Cell N=""pageheight"" F=""30"" V=""30""/></PageSheet>" &
            Sh(1, Braced(gArea), gArea, "Objekte", "PinX=5|PinY=5|Width=4|Height=2|FillForegnd=RGB(255,0,0)|LinePattern=1", "Data2=""Flaeche""") &
            Sh(2, Braced(gMachine), gMachine, "Objekte", "PinX=12|PinY=5|Width=2|Height=1") &
            Sh(3, Braced(gText), gText, "Beschriftung", "PinX=5|PinY=10|Width=3|Height=0.5|Char.Size=0.1667", "Text=""Halle 1""") &
            Sh(4, "Bemaßung", gDim, "Bemaßung", "BeginX=3|BeginY=2|EndX=7|EndY=2|Angle=GUARD(0)", "OneD=""1""") &
            Sh(5, "Sheet.5", gNode1, "Netz", "PinX=3|PinY=15|" & net) & Sh(6, "Sheet.6", gNode2, "Netz", "PinX=9|PinY=15|" & net) &
            Sh(7, "Sheet.7", gEdge, "Netz", "BeginX=PAR(PNT(Sheet.5!Connections.X1,Sheet.5!Connections.Y1))|EndX=PAR(PNT(Sheet.6!Connections.X1,Sheet.6!Connections.Y1))|" & net, "OneD=""1""") &
            "</Page></VisioDocument>"
    End Function

    ''' <summary>The object with the converter's own DummyProxy (as the conversion gives one), on a layer.</summary>
    Private Function Obj(lo As LayoutObjectBase, layer As String) As LayoutObjectBase
        ' DummyProxy is a non-public type nested in Converter, so it is created through
        ' reflection, with the object's VistableType as its constructor argument.
        lo.Proxy = CType(Activator.CreateInstance(GetType(Converter).GetNestedType("DummyProxy", BindingFlags.NonPublic), lo.VistableType), IEngineProxy)
        lo.Layer = New LayerImplementation(layer)
        Return lo
    End Function

    ''' <summary>A .vtl (zip) holding layout.vsd, LayoutData.v1.xml and, unless version is Nothing, a MetaData.xml of that version.</summary>
    Private Function MakeVtl(name As String, version As String) As String
        Dim src = Path.Combine(_dir, name)
        Directory.CreateDirectory(src)
        ' The DTO's path is inside the source folder, so Save writes the layout data next to the
        ' other files that go into the zip.
        Dim dto As New LayoutDTO(Path.Combine(src, "LayoutData.v1.xml"))
        ' the machine's master in the local repository, with its .dxf drawing
        Dim master As New Models.Master(Guid.NewGuid, "Unbekannt")
        master.Files.Add(New FileAsset(gMachine.ToString & ".dxf", FileAssetTypes.CadDrawing2D))
        Dim repo = Path.Combine(Valvato.Core.PublicSettingsProperty.Settings.VttAppDataPath, "assets") ' the local repository (v3)
        Directory.CreateDirectory(Path.Combine(repo, master.Guid.ToString))
        File.WriteAllText(Path.Combine(repo, master.Guid.ToString, gMachine.ToString & ".dxf"), "0" & vbLf & "EOF" & vbLf)
        ' The master list is saved to masters.xml in the same folder as the master's files.
        Storage.DataStorage(Of Valvato.Vistable.Models.Core.MasterCollection).Save(New Valvato.Vistable.Models.Core.MasterCollection From {master}, Path.Combine(repo, "masters.xml"))
        ' MasterId links the machine to the master saved above, so the converter can find its .dxf
        ' in the repository.
        Dim machine = CType(Obj(New PhysicalLayoutObject(gMachine, "Unbekannt"), "Objekte"), PhysicalLayoutObject)
        machine.MasterId = master.Guid
        dto.Objects.Add(Obj(New PhysicalLayoutObject(gArea, "Flaeche"), "Objekte"))
        dto.Objects.Add(machine)
        ' Unlike the other two objects, the text field gets no proxy, only a layer.
        dto.Objects.Add(New TextField(gText) With {.Text = "Halle 1", .Layer = New LayerImplementation("Beschriftung")})
        dto.Save()
        If version IsNot Nothing Then
            ' Serialized with a DataContractSerializer; when version is Nothing no MetaData.xml is
            ' written, which the missing-metadata case needs.
            Dim md As New LayoutDocument.MetaData With {.Version = New LayoutDocument.IMetaData.VersionClass(version), .Title = "Plan"}
            Using w = Xml.XmlWriter.Create(Path.Combine(src, "MetaData.xml"))
                Call New Runtime.Serialization.DataContractSerializer(GetType(LayoutDocument.MetaData)).WriteObject(w, md)
            End Using
        End If
        File.WriteAllText(Path.Combine(src, "layout.vsd"), VsdXml())
        ' Zips every file in the source folder, including any placed there beforehand, into
        ' _dir/<name>.vtl.
        Valvato.Core.IO.Zip.ZipFiles(Directory.GetFiles(src).ToList, name & ".vtl", _dir)
        Return Path.Combine(_dir, name & ".vtl")
    End Function

    ''' <summary>
    ''' Clears the log folder first, so Single finds exactly this run's log; it throws if the run
    ''' wrote no log or more than one.
    ''' </summary>
    Private Function RunLog(vtl As String, ParamArray options As String()) As String
        Dim logDir = Valvato.Core.PublicSettingsProperty.Settings.LoggingPath
        For Each f In Directory.GetFiles(logDir)
            File.Delete(f)
        Next
        ' "-batch" always comes before any extra options, so the run never reaches the WPF path.
        Converter.Run({"-vtl", vtl, "-batch"}.Concat(options).ToArray)
        Return File.ReadAllText(Directory.GetFiles(logDir, "vtlconverter_*.log").Single)
    End Function

    ''' <summary>
    ''' Calls a non-public instance method by name through reflection; GetMethod throws if the name
    ''' is overloaded.
    ''' </summary>
    Private Shared Function Invoke(c As Converter, name As String, ParamArray args As Object()) As Object
        Return GetType(Converter).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(c, args)
    End Function

    <Fact>
    Public Sub Run_ConvertsThroughVisioAndEndsAtTheRefusedLicence()
        ' A unique name keeps this run's output folder under temp/vtlconverter apart from other
        ' runs.
        Dim vtl = MakeVtl("plan" & Guid.NewGuid.ToString("N"), "2.7.002")
        Dim log = RunLog(vtl)
        ' The converter unpacks and rewrites the .vtl here, so the MetaData.xml and
        ' ViewDataService.xml checks below read from this folder.
        Dim outputdir = Path.Combine(Path.GetTempPath, "vtlconverter", Path.GetFileNameWithoutExtension(vtl))

        Assert.Contains("Vtl version meta data: 2.7.002", log)
        Assert.Contains("valid layout object collected: " & gDim.ToString, log) ' the dimensioning as a Measurement
        Assert.Contains("LicenseException", log)
        Assert.Contains("InkShapes", File.ReadAllText(Path.Combine(outputdir, "MetaData.xml"))) ' rewritten in the new format
        Assert.True(File.Exists(Path.Combine(outputdir, "ViewDataService.xml")))
        ' No DWG is written, because the run stops at the licence call.
        Assert.False(File.Exists(Path.ChangeExtension(vtl, ".dwg")))

        ' without -batch the refusal fails the run with exit code 1, then ends the WPF application (missing under Mono)
        Assert.ThrowsAny(Of Exception)(Sub() Converter.Run({"-vtl", vtl}))
        ' The run sets the process-wide exit code to 1; it is reset afterwards so that later tests
        ' and the test host do not inherit it.
        Assert.Equal(1, Environment.ExitCode)
        Environment.ExitCode = 0
        ' The partial log lands in the output folder even when the run fails.
        Assert.Contains("LicenseException", File.ReadAllText(Path.Combine(outputdir, "vtlconverter-partial.log")))
    End Sub

    <Fact>
    Public Sub Run_UnpacksEachVtlIntoAnEmptiedFolder()
        ' The first .vtl of this name holds a LayoutExplorerData.xml in the new form, the second none.
        Dim name = "zweimal" & Guid.NewGuid.ToString("N")
        Directory.CreateDirectory(Path.Combine(_dir, name))
        ' Placed in the source folder, so MakeVtl zips it into the first .vtl only.
        File.WriteAllText(Path.Combine(_dir, name, "LayoutExplorerData.xml"), "<Layout/>")
        RunLog(MakeVtl(name, "2.7.002"))
        ' Removed before the second MakeVtl, so the second .vtl lacks the file.
        File.Delete(Path.Combine(_dir, name, "LayoutExplorerData.xml"))
        RunLog(MakeVtl(name, "2.7.002"))
        ' Both runs unpack into the same folder. The assertion expects that folder to hold only
        ' what the second .vtl brought.
        Assert.Null(New Converter().GetLegacyLEData(Path.Combine(Path.GetTempPath, "vtlconverter", name)))
    End Sub

    <Fact>
    Public Sub ConvertToNewViewData_KeepsAViewFileItCannotRead()
        ' a saved view in a file that was cut short, so the reader fails on it
        Dim vds As New ViewDataService With {.Views = New System.Collections.ObjectModel.ObservableCollection(Of IView) From {New View("Halle 1")}}
        Dim sw As New StringWriter
        Using w = Xml.XmlWriter.Create(sw)
            Call New Runtime.Serialization.DataContractSerializer(GetType(ViewDataService)).WriteObject(w, vds)
        End Using
        ' Cutting the text before "</Views>" leaves XML that the reader cannot parse.
        Dim text = sw.ToString.Substring(0, sw.ToString.IndexOf("</Views>"))
        File.WriteAllText(Path.Combine(_dir, "ViewDataService.xml"), text)
        Call New Converter().ConvertToNewViewData(_dir)
        ' The file is expected to be left exactly as it was, not replaced or emptied.
        Assert.Equal(text, File.ReadAllText(Path.Combine(_dir, "ViewDataService.xml")))
    End Sub

    <Fact>
    Public Sub Run_StopsBeforeConvertingWhenTheVersionIsOldOrMissing_UnlessIgnored()
        ' Version 2.6.000 makes the run stop with "Thus failed." before any licence attempt.
        Dim old = MakeVtl("old" & Guid.NewGuid.ToString("N"), "2.6.000")
        Dim oldLog = RunLog(old)
        Assert.Contains("Thus failed.", oldLog)
        Assert.DoesNotContain("LicenseException", oldLog)
        Dim md As LayoutDocument.IMetaData = Nothing
        ' Called directly with False, the check throws, and it sets exit code 2 first, which the
        ' next line reads.
        Assert.ThrowsAny(Of Exception)(Sub() Call New Converter().CheckForPreconditions(False, md, Path.Combine(Path.GetTempPath, "vtlconverter", Path.GetFileNameWithoutExtension(old))))
        Assert.Equal(2, Environment.ExitCode) ' set before the WPF shutdown, which Mono lacks
        Environment.ExitCode = 0
        ' Built with no MetaData.xml at all.
        Assert.Contains("unable to read any meta data", RunLog(MakeVtl("none" & Guid.NewGuid.ToString("N"), Nothing)))
        ' With -ignoreversion the same old file passes the precondition and goes on to structural
        ' version detection.
        Dim ignored = RunLog(old, "-ignoreversion")
        Assert.Contains("ignoreVersion=True", ignored) ' passed the precondition into ConvertVtlToDwg
        Assert.Contains("Structural version detection result: >= 2.6", ignored)
    End Sub

    <Fact>
    Public Sub ConvertNetworks_MakesNodesAndTheEdgeBetweenThem()
        Dim file = Path.Combine(_dir, "net.vsd")
        IO.File.WriteAllText(file, VsdXml())
        ' VsdXml is written to a file so it can be opened as a Visio document and its first page
        ' passed to ConvertNetworks.
        Dim page = New Microsoft.Office.Interop.Visio.InvisibleApp().Documents.Open(file).Pages(1)
        Dim nodes As New List(Of LayoutObjectTypes.INode), edges As New List(Of LayoutObjectTypes.IEdge)
        Dim c As New Converter
        ' LayoutDTO("") serves only to supply an empty object collection.
        c.ConvertNetworks(page, New LayoutDTO("").Objects, nodes, edges)
        ' Shapes 5 and 6 become the nodes; shape 7, whose ends point at them, becomes the single
        ' edge.
        Assert.Equal(2, nodes.Count)
        Assert.Equal("Strom", nodes(0).NetworkName)
        Assert.Single(edges)
    End Sub

    <Fact>
    Public Sub StepsBehindTheLicence_WriteTheDwgWithOneReferencePerObjectAndTheDimension()
        Dim c As New Converter, m As New devDept.Eyeshot.Model, bbs As New BlockBuilderService
        ' the machine's 2D asset: a 2 x 1 m outline
        Dim asset As New devDept.Eyeshot.Model
        ' A closed 2000 x 1000 outline in millimetres, i.e. the 2 x 1 m machine drawing.
        asset.Entities.Add(New LinearPath(New Point3D(0, 0, 0), New Point3D(2000, 0, 0), New Point3D(2000, 1000, 0), New Point3D(0, 1000, 0), New Point3D(0, 0, 0)))
        Dim dxf = Path.Combine(_dir, gMachine.ToString & ".dxf")
        Call New devDept.Eyeshot.Translators.WriteAutodesk(New devDept.Eyeshot.Translators.WriteAutodeskParams(asset), dxf).DoWork()
        Dim existing As New Dictionary(Of Guid, String) From {{gMachine, dxf}}
        ' Writes a block into m for each Guid in existing, reading the drawing just saved.
        Invoke(c, "WriteBlocksForExistingFiles", existing, m, bbs)

        Dim machine = CType(Obj(New PhysicalLayoutObject(gMachine, "Unbekannt"), "Objekte"), PhysicalLayoutObject)
        ' The block's 2000 x 1000 becomes 4000 x 1000. Turned by 90 degrees, its extent is 1000 in
        ' x and 4000 in y, centred on (10000, 5000). That gives x from 9500 to 10500 and y from
        ' 3000 to 7000, which the assertions below check at their edges.
        machine.Width = 4000 : machine.Length = 1000 : machine.PosX = 10000 : machine.PosY = 5000 : machine.Angle = 90
        Dim area = CType(Obj(New PhysicalLayoutObject(gArea, "Flaeche"), "Objekte"), PhysicalLayoutObject)
        area.Width = 4000 : area.Length = 2000
        Dim text As New TextField(gText) With {.Text = "Halle 1", .Layer = New LayerImplementation("Beschriftung")}
        ' The empty dictionaries mean no shapes were exported through Visio and no groups are
        ' shared.
        Invoke(c, "CreateBlockRefsForPhysicalObjects", New Dictionary(Of Guid, PhysicalLayoutObject) From {{gMachine, machine}},
               New Dictionary(Of Guid, String), existing, New Dictionary(Of String, List(Of Guid)), m, bbs)
        Invoke(c, "CreateBlockRefsForPrimitives", New List(Of PhysicalLayoutObject) From {area}, m)
        ' The text's font size (300) is looked up by its Guid.
        Invoke(c, "CreateBlockRefsForTexts", New List(Of TextField) From {text}, m, bbs, New Dictionary(Of Guid, Double) From {{gText, 300}})
        ' The measurement must be a valid object before DrawDimensionings, which takes the
        ' LinearDim keyed by the same Guid.
        c.AddToValidLayoutObjects(Obj(New Measurement(gDim), c.MeasurementLayerName3x))
        Invoke(c, "DrawDimensionings", m, New Dictionary(Of Guid, LinearDim) From {{gDim, New LinearDim(Plane.XY, New Point3D(0, 0, 0), New Point3D(2000, 0, 0), New Point3D(1000, 500, 0), 100)}})

        ' Each block reference carries its object's Guid in the VTT_GUID attribute; this is how
        ' the machine's reference is found.
        Dim br = m.Entities.OfType(Of BlockReference).Single(Function(b) b.Attributes("VTT_GUID").Value = gMachine.ToString)
        ' the 2 x 1 m block scaled to the 4 x 1 m object and turned by 90 degrees about (10, 5) m
        Dim pts = br.Explode(m.Blocks, False, False, Nothing).OfType(Of LinearPath).Single.Vertices
        Assert.Equal(9500, pts.Min(Function(p) p.X), 3)
        Assert.Equal(7000, pts.Max(Function(p) p.Y), 3)

        ' The DTO holds just the objects collected as valid, which SaveDwg checks against the
        ' entities in m.
        Dim dto As New LayoutDTO(Path.Combine(_dir, "LayoutData.v1.xml"))
        For Each lo In c.ValidLayoutObjects.Values
            dto.Objects.Add(lo)
        Next
        Dim dwg = Path.Combine(_dir, "plan.dwg")
        Invoke(c, "SaveDwg", m, dwg, New List(Of ILayer), New List(Of String), dto.Objects, _dir)
        ' The DWG is read as text only to find the Guid strings and the DIMENSION entity name in
        ' it.
        Dim dwgText = File.ReadAllText(dwg)
        For Each g In {gMachine, gArea, gText, gDim}
            Assert.Contains(g.ToString, dwgText)
        Next
        Assert.Contains("DIMENSION", dwgText)

        ' The remaining steps write the new LayoutExplorerData.xml and FloorspaceFootprint.xml
        ' from the same valid objects.
        c.ConvertToNewLEData(_dir, c.ValidLayoutObjects.Values.ToList, False)
        c.ConvertToNewFfpData(_dir)
        Assert.True(File.Exists(Path.Combine(_dir, "LayoutExplorerData.xml")) AndAlso File.Exists(Path.Combine(_dir, "FloorspaceFootprint.xml")))
    End Sub

    <Fact>
    Public Sub StepsBehindTheLicence_GiveEachMachineTheBlockItsGroupWasWrittenUnder()
        Dim c As New Converter, m As New devDept.Eyeshot.Model, bbs As New BlockBuilderService
        ' two machines sharing a repository file: one block, named after the group's first Guid
        Dim asset As New devDept.Eyeshot.Model
        asset.Entities.Add(New LinearPath(New Point3D(0, 0, 0), New Point3D(2000, 0, 0), New Point3D(2000, 1000, 0)))
        Dim dxf = Path.Combine(_dir, "press.dxf")
        Call New devDept.Eyeshot.Translators.WriteAutodesk(New devDept.Eyeshot.Translators.WriteAutodeskParams(asset), dxf).DoWork()
        Dim g1 = Guid.NewGuid, g2 = Guid.NewGuid
        ' Both Guids point to one file, so one block is written, named after the first Guid's
        ' leading 30 characters.
        Dim existing As New Dictionary(Of Guid, String) From {{g1, dxf}, {g2, dxf}}
        Invoke(c, "WriteBlocksForExistingFiles", existing, m, bbs)
        ' the machine on the page: exported through Visio as a master named after it
        c.InitVisio()
        Dim file = Path.Combine(_dir, "m.vsd")
        IO.File.WriteAllText(file, VsdXml())
        Dim page = c.vApp.Documents.Open(file).Pages(1)
        Dim machines As New Dictionary(Of Guid, PhysicalLayoutObject)
        For Each g In {gMachine, g1, g2}
            machines.Add(g, CType(Obj(New PhysicalLayoutObject(g, "Unbekannt"), "Objekte"), PhysicalLayoutObject))
            machines(g).Width = 2000 : machines(g).Length = 1000
        Next
        ' The machine is placed on the page, exported as a drawing per Guid, and merged into m as
        ' a block named after that Guid.
        c.ShapeFromLo(machines(gMachine), page)
        Dim dwgFiles = Invoke(c, "ExportShapesToNamedBlocks", New List(Of Guid) From {gMachine}, page)
        Invoke(c, "MergeBlocks", bbs, m, dwgFiles, New List(Of String), _dir)

        ' All three machines get references: gMachine is listed among the exported shapes, and g1
        ' and g2 are listed among the existing files.
        Invoke(c, "CreateBlockRefsForPhysicalObjects", machines, New Dictionary(Of Guid, String) From {{gMachine, Guid.NewGuid.ToString}}, existing,
               New Dictionary(Of String, List(Of Guid)), m, bbs)
        Dim blocks = m.Entities.OfType(Of BlockReference).ToDictionary(Function(b) b.Attributes("VTT_GUID").Value, Function(b) b.BlockName)
        Assert.Equal(3, blocks.Count)
        ' g2 gets g1's block, the one its shared file was written under.
        Assert.Equal(g1.ToString.Substring(0, 30), blocks(g2.ToString))
        Assert.Equal(gMachine.ToString.Substring(0, 30), blocks(gMachine.ToString))
    End Sub

    <Fact>
    Public Sub ExportShapesToNamedBlocks_WritesAnEmbeddedDrawingBeforeTheExtractFolderExists()
        Dim c As New Converter
        ' the machine's embedded drawing: a compound file whose "Contents" stream holds a DXF
        Dim asset As New devDept.Eyeshot.Model
        asset.Entities.Add(New Line(New Point3D(0, 0, 0), New Point3D(2000, 1000, 0)))
        Dim dxf = Path.Combine(_dir, "ole.dxf")
        Call New devDept.Eyeshot.Translators.WriteAutodesk(New devDept.Eyeshot.Translators.WriteAutodeskParams(asset), dxf).DoWork()
        Dim ole As New MemoryStream, bytes = File.ReadAllBytes(dxf)
        ' A version 3 compound file with a "Contents" stream holding the DXF bytes; LeaveOpen
        ' keeps the memory stream readable after the storage is disposed.
        Using root = OpenMcdf.RootStorage.Create(ole, OpenMcdf.Version.V3, OpenMcdf.StorageModeFlags.LeaveOpen), contents = root.CreateStream("Contents")
            contents.Write(bytes, 0, bytes.Length)
        End Using
        Dim vsd = Path.Combine(_dir, "ole.vsd")
        File.WriteAllText(vsd, $"<VisioDocument><Page Name=""Seite-1""><Shape Type=""2"" Name=""{Braced(gMachine)}"" UniqueID=""{Braced(gMachine)}""><Shape ForeignType=""-32256""/></Shape></Page></VisioDocument>")
        Dim page = New Microsoft.Office.Interop.Visio.InvisibleApp().Documents.Open(vsd).Pages(1)
        ' The OLE bytes go into the first sub-shape of the machine's group shape on the page.
        c.ShapeFromLo(Obj(New PhysicalLayoutObject(gMachine, "Unbekannt"), "Objekte"), page).Shapes(1).ForeignData = ole.ToArray
        ' the first run: the temp extract folder does not exist yet
        Dim extract = Path.Combine(Path.GetTempPath, "vtlconverterextract")
        ' Deleting the extract folder forces the path where it must first be created.
        If Directory.Exists(extract) Then Directory.Delete(extract, True)
        Dim dwgFiles = CType(Invoke(c, "ExportShapesToNamedBlocks", New List(Of Guid) From {gMachine}, page), List(Of String))
        ' The exported drawing must contain the first 31 characters of the machine's upper-case
        ' Guid.
        Assert.Contains(gMachine.ToString.ToUpper.Substring(0, 31), File.ReadAllText(dwgFiles.Single))
    End Sub

    <Fact>
    Public Sub SaveDwg_FailsTheSyncCheckForAnObjectWithoutEntity()
        Dim c As New Converter, m As New devDept.Eyeshot.Model
        ' The private batch flag is set through reflection, so the failing check logs instead of
        ' reaching the WPF path.
        GetType(Converter).GetField("_IsBatchMode", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(c, True)
        c.AddToValidLayoutObjects(Obj(New Measurement(gDim), c.MeasurementLayerName3x))
        Dim dto As New LayoutDTO("")
        dto.Objects.Add(c.ValidLayoutObjects(gDim))
        Dim dwg = Path.Combine(_dir, "empty.dwg")
        ' m holds no entity for the measurement, so the sync check fails: no file is written, and
        ' the message goes to the private _content log text.
        Invoke(c, "SaveDwg", m, dwg, New List(Of ILayer), New List(Of String), dto.Objects, _dir)
        Assert.False(File.Exists(dwg))
        Assert.Contains("entity not found for: " & gDim.ToString, CStr(GetType(Converter).GetField("_content", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(c)))
    End Sub

    <Fact>
    Public Sub CreateBlockRefsForTexts_SkipsATextWithoutFontSizeAndDrawsTheOtherInItsOwnColour()
        Dim c As New Converter, m As New devDept.Eyeshot.Model
        Dim red As New TextField(gText) With {.Text = "Halle 1", .Color2D = "#FFFF0000", .Layer = New LayerImplementation("Beschriftung")}
        Dim unsized As New TextField(gDim) With {.Text = "Lager", .Layer = New LayerImplementation("Beschriftung")}
        ' gDim's font size is 0, so the "Lager" text is the one that gets skipped.
        Invoke(c, "CreateBlockRefsForTexts", New List(Of TextField) From {red, unsized}, m, New BlockBuilderService, New Dictionary(Of Guid, Double) From {{gText, 300}, {gDim, 0}})
        Assert.Equal({gText}, c.ValidLayoutObjects.Keys) ' a valid object without reference would fail the DWG's sync check
        Dim br = m.Entities.OfType(Of BlockReference).Single
        Assert.Equal(colorMethodType.byEntity, br.ColorMethod)
        ' Color2D "#FFFF0000" is read as ARGB, giving opaque red set on the reference itself.
        Assert.Equal(Drawing.Color.Red.ToArgb, br.Color.ToArgb)
    End Sub

    <Fact>
    Public Sub ValidateFileAssets_SkipsADxfWhoseWrlCannotBeRead()
        Dim c As New Converter, master = Guid.NewGuid
        Dim wrl = Path.Combine(_dir, "masters", master.ToString, "plan.wrl")
        Directory.CreateDirectory(Path.GetDirectoryName(wrl))
        ' "1.5x" makes WRL2Parser's Double.Parse fail, so the master's .wrl cannot be read.
        File.WriteAllText(wrl, "Shape { geometry IndexedLineSet { coord Coordinate { point [ 0 0 0, 1.5x 0 0 ] } coordIndex [ 0, 1, -1 ] } }")
        Dim dxf As New Valvato.Vistable.Model.DxfObject(gArea, New Cartesian3Dimension(1000, 500, 0)) With {.MasterId = master}
        dxf.Files.Add(New FileAsset("plan.wrl"))
        Invoke(c, "ValidateFileAssets", Nothing, _dir, New List(Of LayoutObjectTypes.ILayoutObject) From {dxf},
               New Dictionary(Of Guid, LayoutObjectTypes.IDxfObject), New Dictionary(Of Guid, LayoutObjectTypes.IPhysicalLayoutObject))
        ' The unreadable drawing keeps the object out of ValidLayoutObjects.
        Assert.Empty(c.ValidLayoutObjects)
    End Sub

    <Fact>
    Public Sub RestoreDxfObjects_WritesEachFileWithOnlyItsOwnReference()
        Dim c As New Converter, m As New devDept.Eyeshot.Model
        Dim restore As New Dictionary(Of Guid, LayoutObjectTypes.IDxfObject)
        For Each g In {gArea, gMachine}
            ' Each block is named after the first 30 characters of its object's Guid, the name the
            ' restore step looks for.
            Dim blk As New devDept.Eyeshot.Block(g.ToString.Substring(0, 30))
            blk.Entities.Add(New Line(New Point3D(0, 0, 0), New Point3D(1000, 500, 0)))
            m.Blocks.Add(blk)
            Dim dxf = CType(Obj(New Valvato.Vistable.Model.DxfObject(g, New Cartesian3Dimension(1000, 500, 0)), "CAD"), Valvato.Vistable.Model.DxfObject)
            dxf.MasterId = g : dxf.Width = 1000 : dxf.Length = 500
            dxf.Files.Add(New FileAsset("plan.dxf"))
            restore.Add(g, dxf)
        Next
        Invoke(c, "RestoreDxfObjects", restore, _dir, New BlockBuilderService, m)
        ' Each master folder gets its own plan.dxf, and the machine's file must not contain the
        ' area's block name.
        Assert.DoesNotContain(gArea.ToString.Substring(0, 30), File.ReadAllText(Path.Combine(_dir, "masters", gMachine.ToString, "plan.dxf")))
    End Sub

    <Fact>
    Public Sub ConvertDxfObjects_KeepsTheFilesOnceWhenTheFrontPieceIsTheKeptObject()
        ' a dxf group whose rear names no master: the front piece (the object itself) is kept
        Dim piece = "<Shape Type=""1""><Cell N=""PinX"" F=""1""/><Cell N=""PinY"" F=""1""/><Cell N=""Width"" F=""2""/><Cell N=""Height"" F=""1""/></Shape>"
        Dim vsd = Path.Combine(_dir, "dxf.vsd")
        ' A group shape whose name and UniqueID are the area's braced Guid, holding two equal 2 x
        ' 1 pieces; ClusterId below matches that name.
        File.WriteAllText(vsd, $"<VisioDocument><Page Name=""Seite-1""><Shape Type=""2"" Name=""{Braced(gArea)}"" UniqueID=""{Braced(gArea)}"">{piece}{piece}</Shape></Page></VisioDocument>")
        Dim page = New Microsoft.Office.Interop.Visio.InvisibleApp().Documents.Open(vsd).Pages(1)
        Dim dxf = CType(Obj(New Valvato.Vistable.Model.DxfObject(gArea, New Cartesian3Dimension(1000, 500, 0)), "CAD"), Valvato.Vistable.Model.DxfObject)
        dxf.ClusterId = Braced(gArea)
        dxf.Files.Add(New FileAsset("plan.dxf"))
        Dim objects = New LayoutDTO("").Objects
        objects.Add(dxf)
        Invoke(New Converter, "ConvertDxfObjects", objects, page, _dir)
        ' After conversion, the kept object lists plan.dxf once, not twice.
        Assert.Equal({"plan.dxf"}, CType(objects.Single, Valvato.Vistable.Model.DxfObject).Files.Select(Function(f) f.Path))
    End Sub

    <Fact>
    Public Sub WRL2Parser_ReadsLayersAndLinesOfLineSets()
        Dim wrl = Path.Combine(_dir, "a.wrl")
        File.WriteAllText(wrl, "#VRML V2.0 utf8" & vbLf & "DEF Kontur Shape { appearance Appearance { material Material { emissiveColor 1 0 0 } }" & vbLf &
                          " geometry IndexedLineSet { coord Coordinate { point [ 0 0 0, 1.5 0 0, 1.5 2 0 ] } coordIndex [ 0, 1, 2, -1 ] } }")
        Dim set1 = New DXF.WRL2Parser().ParseWRLFile(wrl)
        Assert.Equal("Kontur", set1.Layers.Single.Name)
        Assert.Equal(2, set1.LineCount)
        Assert.Equal(Drawing.Color.FromArgb(255, 0, 0).ToArgb, set1.Layers(0).Color.ToArgb)
        Assert.Equal(2.0, set1.Layers(0).Lines(1).Y2)
    End Sub

End Class
