Imports System.IO
Imports Valvato.Vistable.TypeLibrary
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes
Imports Valvato.Vistable.TypeLibrary.Models
Imports Valvato.Vistable.TypeLibrary.Primitives
Imports Valvato.Vistable.TypeLibrary.Storage
Imports UC = Valvato.Vistable.TypeLibrary.UserCellNames.UserCells

Public Class TypeLibraryTests

    <Fact>
    Public Sub UserCellNamesMapBothWays()
        ' Each enum value except _ERROR must have a non-empty name, and that name must map back to
        ' the same value.
        For Each kind As UC In [Enum].GetValues(GetType(UC))
            If kind = UC._ERROR Then Continue For
            Dim name = UserCellNames.UserCellName(kind)
            Assert.NotEqual("", name)
            Assert.Equal(kind, UserCellNames.UserCellFromName(name))
        Next
        ' old spellings, names other parts use, contains-rule, unknown
        Assert.Equal(UC.FlowID, UserCellNames.UserCellFromName("Flussid"))
        Assert.Equal("Hoehe", UserCellNames.UserCellName(UC.height))
        Assert.Equal("valvato_vistable_Measure_2_SinkShape", UserCellNames.UserCellName(UC.MeasureSinkAligned))
        Assert.Equal(UC.LayersLocked, UserCellNames.UserCellFromName("xLayersLocked_2"))
        Assert.Equal(UC._ERROR, UserCellNames.UserCellFromName("nope"))
        Assert.Equal("", UserCellNames.UserCellName(UC._ERROR))
    End Sub

    <Fact>
    Public Sub SpecialMasterGuidsAreFixed()
        ' External id 25 must resolve to AreaSmall.
        Assert.Equal(SpecialMasterGuids.AreaSmall, SpecialMasterGuids.GuidFromExternalId(25))
        Assert.Contains(SpecialMasterGuids.TextField, SpecialMasterGuids.AllSpecialObjectGuids)
        ' Checking that the list holds ten distinct Guids catches both a missing entry and a
        ' duplicated one.
        Assert.Equal(10, SpecialMasterGuids.AllSpecialObjectGuids.Distinct().Count())
    End Sub

    <Fact>
    Public Sub MergedPropertyBagOverTwoMasters()
        ' Masters stand in for layout objects here. Both share a type and a layer name but differ
        ' in ShowLabel.
        Dim a As New Master(Guid.NewGuid(), "Flaeche") With {.ShowLabel = True, .Layer = New LayerImplementation("Objekte")}
        Dim b As New Master(Guid.NewGuid(), "Flaeche") With {.ShowLabel = False, .Layer = New LayerImplementation("Objekte")}
        Dim sel As New MasterSelection()
        sel.Add(a)
        sel.Add(b)
        Dim bag = sel.MergedPropertyBag
        Assert.Equal("Flaeche", bag.Type)
        Assert.Equal("Objekte", bag.Layer.Name)
        ' Values that differ across the selection read as Nothing from the merged bag.
        Assert.Null(bag.ShowLabel)
        ' Writing to the bag writes to every selected object, so afterwards the merged value reads
        ' back as True.
        bag.ShowLabel = True
        Assert.True(a.ShowLabel AndAlso b.ShowLabel)
        Assert.Equal(True, sel.MergedPropertyBag.ShowLabel)
        ' Adding an object that is already selected is expected to throw ArgumentException rather
        ' than be ignored.
        Assert.Throws(Of ArgumentException)(Sub() sel.Add(a))
    End Sub

    <Fact>
    Public Sub DataStorageSavesAndLoadsMasterAndLibrary()
        ' Each run uses its own folder under the temp path, so runs cannot see each other's files.
        Dim dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Directory.CreateDirectory(dir)
        Dim m As New Master(Guid.NewGuid(), "modul") With {.Name = "Press", .BasePath = dir, .Width = 2000}
        m.Files.Add(New FileAsset("press.vss", FileAssetTypes.VisioBinaryData))
        m.Serialize()
        ' Reading back must restore BasePath from the file location, because BasePath itself is
        ' not stored.
        Dim back = Master.Deserialize(Path.Combine(dir, "master.xml"))
        Assert.Equal(m.Guid, back.Guid)
        Assert.Equal("Press", back.Name)
        Assert.Equal(dir, back.BasePath)
        Assert.Equal("press.vss", FileAsset.GetAsset(back, FileAssetTypes.VisioBinary).Path)

        Dim lib1 As New Library(Path.Combine(dir, "user.models.library.xml"))
        Dim cat As New Catalog(lib1, "Presses", "me")
        cat.Masters.Add(m.Guid)
        Dim subCat As New Catalog(lib1, "Small")
        ' The sub-catalog gets a second master Guid, so the nested counts below can be told apart
        ' from the top-level ones.
        subCat.Masters.Add(Guid.Empty)
        cat.Catalogs.Add(subCat)
        lib1.Catalogs.Add(cat)
        lib1.Serialize()
        ' Nothing is passed as repository, so the read library has no Parent. The test only checks
        ' the catalog links.
        Dim lib2 = Library.Deserialize(lib1.FilePath, Nothing)
        ' The two catalogs are cat and its nested subCat, found at any depth.
        Assert.Equal(2, lib2.GetAllCatalogs().Count)
        ' The last catalog is the nested subCat. It gets Library only through Deserialize's loop
        ' over GetAllCatalogs, since Library is not stored.
        Assert.Same(lib2, lib2.GetAllCatalogs().Last().Library)
        ' m.Guid from cat plus Guid.Empty from subCat gives 2.
        Assert.Equal(2, lib2.Catalogs(0).GetAllMasterGuids().Count)
        ' GetCatalogsContainingMaster checks each catalog's own Masters, so only cat matches m.
        Assert.Single(lib2.GetCatalogsContainingMaster(m))
        Directory.Delete(dir, True)
    End Sub

    <Fact>
    Public Sub LayoutVersionParseAndNumber()
        Dim v As New LayoutDocument.IMetaData.VersionClass("2.6.12")
        ' The parts 2, 6 and 12 give 26012. VersionString pads the build to three digits, giving
        ' "2.6.012".
        Assert.Equal(26012, v.VersionNumber())
        Assert.Equal("2.6.012", v.VersionString())
        ' A string with only two parts is expected to give version number 0.
        Assert.Equal(0, New LayoutDocument.IMetaData.VersionClass("2.6").VersionNumber())
        Assert.Equal(0, New LayoutDocument.IMetaData.VersionClass("0.1.1").Major)
    End Sub

    <Fact>
    Public Sub MergedPropertyBagFollowsTheObjects()
        Dim a As New Master(Guid.NewGuid(), "Flaeche") With {.Layer = New LayerImplementation("Objekte")}
        Dim b As New Master(Guid.NewGuid(), "Flaeche") With {.Layer = New LayerImplementation("Objekte"), .AreaType = "Lager"}
        Dim sel As New MasterSelection()
        sel.Add(a)
        sel.Add(b)
        Dim bag = sel.MergedPropertyBag
        ' AreaType is Nothing on one master and "Lager" on the other, so it reads as Nothing from
        ' the bag.
        Assert.Null(bag.AreaType)
        Assert.Equal("Objekte", bag.Layer.Name)
        ' Assigning a new layer through the bag must be visible when the bag is read again.
        bag.Layer = New LayerImplementation("Halle")
        Assert.Equal("Halle", bag.Layer.Name)
    End Sub

    <Fact>
    Public Sub DataStorageKeepsTheOldFileWhenSaveFails()
        Dim file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".xml")
        ' The first save must succeed, so the file holds a known value before the failing save.
        DataStorage(Of Object).Save("kept", file)
        ' The second save is expected to fail. The load below then checks that the earlier content
        ' is still intact, not truncated or half written.
        Assert.ThrowsAny(Of Exception)(Sub() DataStorage(Of Object).Save(New Version(1, 0), file))
        Assert.Equal("kept", DataStorage(Of Object).Load(file))
    End Sub

    <Fact>
    Public Sub MetaDataWithUnsetVersionReadsBack()
        Dim serializer As New Runtime.Serialization.DataContractSerializer(GetType(LayoutDocument.MetaData))
        Dim ms As New MemoryStream()
        ' A default-constructed version is written to check that an unset version survives the
        ' round trip.
        serializer.WriteObject(ms, New LayoutDocument.MetaData With {.Version = New LayoutDocument.IMetaData.VersionClass(), .Title = "Plan"})
        ms.Position = 0
        Dim back = CType(serializer.ReadObject(ms), LayoutDocument.MetaData)
        Assert.Equal("Plan", back.Title)
        ' The unset version reads back as Major 0.
        Assert.Equal(0, back.Version.Major)
    End Sub

    <Fact>
    Public Sub Flow3DWithPositionsBinarySerializes()
        Dim formatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        Dim ms As New MemoryStream()
        ' The end position is built with an explicit z of 0. After a BinaryFormatter round trip,
        ' it must print as "300,400,0".
        formatter.Serialize(ms, New Flow3D(Guid.NewGuid(), 2, Tuple.Create(CByte(1), CByte(2), CByte(3)), New Position(100, 200), New Position(300, 400, 0), 250, 200))
        ms.Position = 0
        Dim back = CType(formatter.Deserialize(ms), Flow3D)
        Assert.Equal("300,400,0", back.EndMillimeters.ToString())
    End Sub

    <Fact>
    Public Sub FileAssetGetAssetSkipsBlankPaths()
        Dim m As New Master(Guid.NewGuid(), "Unbekannt")
        ' The one-argument constructor allows a blank path, and Type is set afterwards. The
        ' two-argument constructor rejects it, as the last assertion shows.
        m.Files.Add(New FileAsset(" ") With {.Type = FileAssetTypes.Image})
        m.Files.Add(New FileAsset("a.png", FileAssetTypes.Image))
        m.Files.Add(New FileAsset("b.png", FileAssetTypes.Image))
        ' GetAsset skips the blank entry and returns the first asset with a real path of the
        ' requested type.
        Assert.Equal("a.png", FileAsset.GetAsset(m, FileAssetTypes.Image).Path)
        Assert.Equal(2, FileAsset.GetAssets(m, FileAssetTypes.Image).Count)
        ' A type with no asset gives Nothing rather than an exception.
        Assert.Null(FileAsset.GetAsset(m, FileAssetTypes.Dxf))
        Assert.Throws(Of ArgumentException)(Function() New FileAsset(" ", FileAssetTypes.Dxf))
    End Sub

    <Fact>
    Public Sub RepositoryCaptionAndAvailable()
        Dim dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        ' The path is given with a trailing backslash, but Caption must equal the folder path
        ' without it.
        Dim repo As New Repository(dir & "\")
        Assert.False(repo.Available)
        ' The folder does not exist yet, so Caption is the "not available" text in either English
        ' or German.
        Assert.Contains(repo.Caption, {"Not available", "Nicht verfügbar"})
        Directory.CreateDirectory(dir)
        ' Available must follow the folder's existence each time it is read, not only at
        ' construction.
        Assert.True(repo.Available)
        Assert.Equal(dir, repo.Caption)
        Directory.Delete(dir)
    End Sub

End Class
