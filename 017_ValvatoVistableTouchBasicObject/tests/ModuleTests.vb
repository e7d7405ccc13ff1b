Imports Valvato.Vistable.Models.Core
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes
Imports Valvato.Vistable.TypeLibrary.UserCellNames

''' <summary>
''' Tests layer copying and the module export through RepositoryProviderService and
''' ModuleManipulator. PointRepository must run before the services are used: it writes the settings
''' file so that the local model repository is a new temp folder holding an empty masters.xml. The
''' export fact builds a placed master and a module master whose .vtl holds a layout that places it,
''' and then checks that the exported .vtm carries the placed master. The bundle facts turn page
''' objects, matched to shapes by GUID, into module.png, module.vsd and module.vtl in a temp folder.
''' </summary>
Public Class ModuleTests

    ''' <summary>The settings file names a new temp folder as the local repository (RepositoryProviderService re-reads it).</summary>
    Private Shared Function PointRepository() As String
        ' A new folder on each call keeps the repositories of tests apart; the settings file is
        ' shared, so each call replaces the repository in use.
        Dim repo As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString())).FullName
        ' The settings folder is created first, since WriteAllText fails on a folder that does not
        ' exist.
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(Valvato.Core.PublicSettingsProperty.SettingsFile))
        IO.File.WriteAllText(Valvato.Core.PublicSettingsProperty.SettingsFile, $"<PublicSettingsProperty><LocalModelRepoPath>{repo}</LocalModelRepoPath></PublicSettingsProperty>")
        ' An empty master collection is saved so that the repository has a masters.xml to read.
        Valvato.Vistable.TypeLibrary.Storage.DataStorage(Of MasterCollection).Save(New MasterCollection(), IO.Path.Combine(repo, "masters.xml"))
        Return repo
    End Function

    <Fact>
    Public Sub ObjectsOffThePageCopyWithTheirLayer()
        ' The shape is of type Flaeche and sits on the page's layer Maschinen.
        Dim page = BasicObjectTests.OpenPage("<Layer Name='Maschinen'/>" & BasicObjectTests.ShapeXml(1, 1, "1", "1", BasicObjectTests.UserXml(UserCells.Typ, """Flaeche"""), "Layers='Maschinen'"))
        Dim objects As New Touch.BasicObject.LayoutObjectTypes.BasicKeyedLayoutObjectCollection()
        Dim lo = objects(New visTABLEBasicObject(page.Shapes(1)))

        Dim copy = lo.CopyToNew(Guid.NewGuid())

        ' The copy's layer is a LayerImplementation, not a page layer, yet it keeps the name and
        ' the visible state.
        Assert.Equal("Maschinen", Assert.IsType(Of Valvato.Vistable.TypeLibrary.LayerImplementation)(copy.Layer).Name)
        Assert.True(copy.Layer.IsVisible)
    End Sub

    <Fact>
    Public Async Function PackedModuleIsExportedWithTheMastersItPlaces() As Threading.Tasks.Task
        Dim repo As String = PointRepository()
        ' The service is stopped in Finally, so it stops even when an assert fails.
        Dim rps As New RepositoryProviderService()
        Try
            Dim placed As New Valvato.Vistable.TypeLibrary.Models.Master(Guid.NewGuid(), "Unbekannt")
            ' Each master's folder is named by its GUID inside the repository.
            placed.BasePath = IO.Directory.CreateDirectory(IO.Path.Combine(repo, placed.Guid.ToString())).FullName
            placed.Serialize()
            Dim modul As New Valvato.Vistable.TypeLibrary.Models.Master(Guid.NewGuid(), "modul")
            modul.BasePath = IO.Directory.CreateDirectory(IO.Path.Combine(repo, modul.Guid.ToString())).FullName
            ' module.vtl is registered as the module's layer data asset, the file the export reads
            ' the placed objects from.
            modul.Files.Add(New Valvato.Vistable.TypeLibrary.Primitives.FileAsset("module.vtl", Valvato.Vistable.TypeLibrary.Primitives.FileAssetTypes.LayoutObjectLayerData))
            ' The module's layout as ModuleManipulator packs it: written by BasicLayout, zipped into the .vtl.
            Dim layout As New Touch.BasicObject.LayoutObjectTypes.BasicLayout(IO.Directory.CreateDirectory(IO.Path.Combine(repo, "layout")).FullName)
            layout.Load()
            ' MasterId links this object to the placed master, the link that the export must
            ' follow.
            layout.Objects.Add(New Valvato.Vistable.Model.PhysicalLayoutObject(Guid.NewGuid(), "Unbekannt") With {.MasterId = placed.Guid})
            layout.Save()
            ' The saved LayoutData.v1.xml is put into module.vtl in the module master's folder,
            ' replacing an entry of the same name.
            Valvato.Core.IO.Zip.AddAndReplaceOneEntry(IO.Path.Combine(modul.BasePath, "module.vtl"), IO.Path.Combine(repo, "layout", "LayoutData.v1.xml"))

            Dim vtm As String = IO.Path.Combine(repo, "module.vtm")
            Assert.True(Await rps.ExportVtmAsync(modul, vtm))
            ' Some entry name in the .vtm must contain the placed master's GUID, so it shows that
            ' the master was packed as well.
            Assert.Contains(Valvato.Core.IO.Zip.ContentList(vtm), Function(e) e.Contains(placed.Guid.ToString()))
        Finally
            rps.StopService()
        End Try
    End Function

    <Fact>
    Public Sub LayoutItemsBecomeAModuleBundle()
        PointRepository()
        Dim flaeche As String = BasicObjectTests.UserXml(UserCells.Typ, """Flaeche""")
        Dim page = BasicObjectTests.OpenPage(BasicObjectTests.ShapeXml(1, 1, "1", "1", flaeche) & BasicObjectTests.ShapeXml(3, 1, "1", "1", flaeche))
        Dim selection As New List(Of ILayoutObject)
        For Each shp As Microsoft.Office.Interop.Visio.Shape In page.Shapes
            ' Each object takes the GUID that ShapeXml gave its shape as a unique ID, so objects
            ' and shapes match.
            selection.Add(New Valvato.Vistable.Model.PhysicalLayoutObject(Guid.Parse(shp.UniqueID(1)), "Flaeche"))
        Next
        Dim dir As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString())).FullName

        Dim result As Boolean
        ' Record.Exception catches a throw, so the file checks below run either way.
        Dim ex = Record.Exception(Sub() result = ModuleManipulator.LayoutItemsToAssets(page, New RepositoryProviderService(), dir, selection))

        ' module.png is expected in both cases, so it is written before anything that can fail.
        Assert.True(IO.File.Exists(IO.Path.Combine(dir, "module.png")))
        If ex IsNot Nothing Then
            ' Under Mono the bin file's WPF DataObject can't be made; the drawing was saved before.
            Assert.Contains("PresentationCore", ex.ToString())
            Assert.True(IO.File.Exists(IO.Path.Combine(dir, "module.vsd")))
        Else
            Assert.True(result)
            ' The entry names are sorted, so the order inside the zip does not matter; there must
            ' be exactly these two.
            Assert.Equal({"LayoutData.v1.xml", "module.vsd"}, Valvato.Core.IO.Zip.ContentList(IO.Path.Combine(dir, "module.vtl")).OrderBy(Function(n) n))
        End If
    End Sub

    <Fact>
    Public Sub LayoutItemsSkipAPastedShapeThatMatchesNoObject()
        PointRepository()
        Dim flaeche As String = BasicObjectTests.UserXml(UserCells.Typ, """Flaeche""")
        ' The second shape is named by its object's GUID but has another unique ID, so its pasted copy matches no object.
        Dim named As Guid = Guid.NewGuid()
        ' The second shape's Name is the GUID of the second object, while its unique ID is a
        ' different new GUID.
        Dim page = BasicObjectTests.OpenPage(BasicObjectTests.ShapeXml(1, 1, "1", "1", flaeche) & BasicObjectTests.ShapeXml(3, 1, "1", "1", flaeche, "Name='{" & named.ToString().ToUpper() & "}'"))
        Dim selection As New List(Of ILayoutObject) From {
            New Valvato.Vistable.Model.PhysicalLayoutObject(Guid.Parse(page.Shapes(1).UniqueID(1)), "Flaeche"),
            New Valvato.Vistable.Model.PhysicalLayoutObject(named, "Flaeche")}
        Dim dir As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString())).FullName

        ' Only module.png is checked, so the test requires that the unmatched shape does not stop
        ' the picture from being written.
        Record.Exception(Sub() ModuleManipulator.LayoutItemsToAssets(page, New RepositoryProviderService(), dir, selection))

        Assert.True(IO.File.Exists(IO.Path.Combine(dir, "module.png")))
    End Sub

End Class
