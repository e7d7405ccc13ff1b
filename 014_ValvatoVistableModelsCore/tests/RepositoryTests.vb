Imports System.Text
Imports Valvato.Core
Imports Valvato.Vistable.Model
Imports Valvato.Vistable.Models.Core
Imports Valvato.Vistable.TypeLibrary
Imports Valvato.Vistable.TypeLibrary.Models
Imports Valvato.Vistable.TypeLibrary.Primitives
Imports Valvato.Vistable.TypeLibrary.Storage

''' <summary>
''' RepositoryProviderService re-reads the settings file (PublicSettingsProperty.Reset), so the
''' file names the test's folders: the local repository, one more repository, the OBJ and log folders.
''' </summary>
Friend Module TestEnv
    ''' <summary>
    ''' Root is set once, on the first use of the module. Any test that touches TestEnv, CadTests
    ''' included, therefore writes the settings file and reloads the settings before anything else.
    ''' </summary>
    Friend ReadOnly Root As String = Init()

    Private Function Init() As String
        ' The N format leaves out the hyphens, so the folder is mc014_ followed by 32 hex digits.
        Dim r = Path.Combine(Path.GetTempPath(), "mc014_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.GetDirectoryName(PublicSettingsProperty.SettingsFile))
        ' The file names the application-data folder, the log folder, the local repository
        ' (models), one more repository (shared) and the OBJ folder, all below r.
        File.WriteAllText(PublicSettingsProperty.SettingsFile, $"<PublicSettingsProperty><VttAppDataPath>{r}</VttAppDataPath><LoggingPath>{r}/log</LoggingPath>" &
                          $"<LocalModelRepoPath>{r}/models</LocalModelRepoPath><ModelRepoPaths><string>{r}/shared</string></ModelRepoPaths><WavefrontPath>{r}/obj</WavefrontPath></PublicSettingsProperty>")
        ' Reset makes PublicSettingsProperty.Settings read the file that was just written.
        PublicSettingsProperty.Reset()
        ' Only the shared repository folder is made here; each RepositoryTests instance makes
        ' models afresh.
        Directory.CreateDirectory(Path.Combine(r, "shared"))
        Return r
    End Function

    Friend Function NewDir(name As String) As String
        ' Each call adds a GUID to the name, so no two calls return the same folder.
        Return Directory.CreateDirectory(Path.Combine(Root, name & "_" & Guid.NewGuid().ToString("N"))).FullName
    End Function
End Module

Public Class RepositoryTests
    Private ReadOnly local As String
    ''' <summary>
    ''' These are the two masters the constructor puts into the local repository, for the tests to
    ''' look up by GUID.
    ''' </summary>
    Private ReadOnly machine As Master, area As Master

    ''' <summary>A local repository: valvato library with one catalog of two masters, no user library.</summary>
    Public Sub New()
        ' models is the settings file's LocalModelRepoPath. It is deleted and made anew so every
        ' test starts from the same repository.
        local = Path.Combine(TestEnv.Root, "models")
        If Directory.Exists(local) Then Directory.Delete(local, True)
        Directory.CreateDirectory(local)
        ' The repository starts with an empty masters.xml, and each master lives in its own folder
        ' below.
        DataStorage(Of MasterCollection).Save(New MasterCollection(), Path.Combine(local, "masters.xml"))
        Dim vlib As New Library(Path.Combine(local, "valvato.models.library.xml"))
        Dim cat As New Catalog(vlib, "Maschinen", "valvato GmbH")
        vlib.Catalogs.Add(cat)
        ' machine has a new GUID and the type Unbekannt. area uses the special small-area GUID and
        ' the type Flaeche, which GetMaster matches by type below.
        machine = NewMaster(Guid.NewGuid(), "Unbekannt", "press.wrl")
        area = NewMaster(SpecialMasterGuids.AreaSmall, "Flaeche", "area.wrl")
        ' The catalog lists its masters by GUID, machine first and area second, and Serialize then
        ' writes the library file.
        cat.Masters.AddRange({machine.Guid, area.Guid})
        vlib.Serialize()
    End Sub

    Private Function NewMaster(id As Guid, type As String, wrl As String) As Master
        ' BasePath is the master's own folder, named by its GUID, and it is created before
        ' Serialize.
        Dim m As New Master(id, type) With {.Name = type, .BasePath = Path.Combine(local, id.ToString())}
        ' This Layer1 file name is what GetMaster matches in the test below.
        m.Files.Add(New FileAsset(wrl, FileAssetTypes.Layer1Data))
        Directory.CreateDirectory(m.BasePath)
        m.Serialize()
        Return m
    End Function

    <Fact>
    Public Sub LoadsRepositoryWithMastersCatalogsAndAssets()
        Dim rps As New RepositoryProviderService()
        Try
            ' The local repository comes first, then the shared one from ModelRepoPaths.
            Assert.Equal({local, Path.Combine(TestEnv.Root, "shared")}, rps.Repositories.Select(Function(r) r.BasePath))
            ' Loading adds a user library file that the constructor never wrote, so the local
            ' repository ends with two libraries.
            Assert.True(File.Exists(Path.Combine(local, "user.models.library.xml")))
            Assert.Equal(2, rps.Repositories.First().Libraries.Count)

            ' A layout object with only the type Flaeche resolves to area.
            Assert.Equal(area.Guid, rps.GetMaster(New PhysicalLayoutObject(Guid.NewGuid(), "Flaeche")).Guid)
            Dim byId As New PhysicalLayoutObject(Guid.NewGuid(), "Unbekannt") With {.MasterId = machine.Guid}
            ' With MasterId set, the GUID decides, even though the type Unbekannt alone would not.
            Assert.Equal(machine.Guid, rps.GetMaster(byId).Guid)
            Dim byWrl As New PhysicalLayoutObject(Guid.NewGuid(), "Unbekannt")
            byWrl.Files.Add(New FileAsset("PRESS.WRL", FileAssetTypes.Layer1Data))
            ' Without a MasterId, the Layer1 file name decides and is compared without regard to
            ' case: PRESS.WRL finds press.wrl.
            Assert.Equal(machine.Guid, rps.GetMaster(byWrl).Guid)
            Assert.Equal("Maschinen", rps.GetCatalogs(rps.GetMaster(byId)).Single().Name)
            ' A master that no catalog lists gives Nothing, not an empty list.
            Assert.Null(rps.GetCatalogs(New Master(Guid.NewGuid(), "Unbekannt")))

            ' No Layer2 asset: the .obj named like the .wrl in WavefrontPath.
            byId.Files.Add(New FileAsset("press.wrl", FileAssetTypes.Layer1Data))
            ' The path stays empty until press.obj exists in the WavefrontPath folder; from then
            ' on that file's path is returned.
            Assert.Equal("", rps.Get3DAssetFilePath(byId))
            Dim obj = Path.Combine(PublicSettingsProperty.Settings.WavefrontPath, "press.obj")
            Directory.CreateDirectory(Path.GetDirectoryName(obj))
            File.WriteAllText(obj, "")
            Assert.Equal(obj, rps.Get3DAssetFilePath(byId))
        Finally
            ' StopService runs in Finally, so the service is stopped even when an assertion fails.
            rps.StopService()
        End Try
    End Sub

    <Fact>
    Public Sub RefreshKeepsTheLocalRepositoryFirst()
        Dim rps As New RepositoryProviderService()
        Try
            ' Refreshing the local repository must not move it out of first place.
            rps.RefreshRepository(rps.Repositories.First())
            Assert.Equal(local, rps.Repositories.First().BasePath)
        Finally
            rps.StopService()
        End Try
    End Sub

    <Fact>
    Public Async Function ExportsAndImportsCatalogAndMaster() As Task
        Dim rps As New RepositoryProviderService()
        Try
            rps.LoadAllMasters()
            Dim cat = rps.CreateCatalog("Neu")
            cat.Masters.Add(machine.Guid)
            Dim outDir = TestEnv.NewDir("out")
            Assert.True(Await rps.ExportVtcAsync(cat, Path.Combine(outDir, "neu.vtc")))

            ' A new repository in an empty folder comes with one library, and that library
            ' receives the import.
            Dim other = rps.AddRepository(TestEnv.NewDir("other"))
            Dim target = other.Libraries.Single()
            Assert.True(Await rps.ImportVtcAsync(Path.Combine(outDir, "neu.vtc"), target))
            Dim imported = Library.Deserialize(target.FilePath, Nothing).Catalogs.Single()
            Assert.Equal("Neu", imported.Name)
            ' The imported catalog keeps its name but gets a new Id, and machine's master.xml is
            ' copied into a folder named by its GUID in the new repository.
            Assert.NotEqual(cat.Id, imported.Id)
            Assert.True(File.Exists(Path.Combine(other.BasePath, machine.Guid.ToString(), "master.xml")))

            Assert.True(Await rps.ExportVtmAsync(area, Path.Combine(outDir, "area.vtm")))
            ' area goes through a single-master vtm package into the catalog made by the vtc
            ' import, where it follows machine.
            Assert.True(Await rps.ImportVtmAsync(Path.Combine(outDir, "area.vtm"), target.Catalogs.Single()))
            Assert.Equal({machine.Guid, area.Guid}, Library.Deserialize(target.FilePath, Nothing).Catalogs.Single().Masters)
            Assert.True(File.Exists(Path.Combine(other.BasePath, area.Guid.ToString(), "master.xml")))

            ' Not a package: the legacy stencil path finds no stencil.
            Assert.False(Await rps.ImportVtcAsync(Path.Combine(outDir, "missing.vtc"), target))
        Finally
            rps.StopService()
        End Try
    End Function
End Class

Public Class FileTests
    <Fact>
    Public Sub CopiesObjWithMtlAndTextures()
        Dim src = TestEnv.NewDir("Obj")
        Directory.CreateDirectory(Path.Combine(src, "tex"))
        ' m.mtl names a.png through map_Kd and b.png through bump with the option -bm 1; only
        ' a.png exists.
        File.WriteAllText(Path.Combine(src, "m.obj"), "mtllib m.mtl" & vbLf & "v 0 0 0")
        File.WriteAllText(Path.Combine(src, "m.mtl"), "newmtl a" & vbLf & "map_Kd tex/a.png" & vbLf & "bump -bm 1 tex/b.png")
        File.WriteAllText(Path.Combine(src, "tex", "a.png"), "")
        Dim target = Path.Combine(TestEnv.NewDir("objout"), "t")

        ' The target folder t does not exist yet, and the copy keeps the relative tex folder below
        ' it.
        Assert.True(ObjUtils.CopyObjWithFilesToDir(Path.Combine(src, "m.obj"), target))
        Assert.True(File.Exists(Path.Combine(target, "m.obj")))
        Assert.True(File.Exists(Path.Combine(target, "m.mtl")))
        Assert.True(File.Exists(Path.Combine(target, "tex", "a.png")))
        ' b.png is not copied because it does not exist, yet the copy still reported True.
        Assert.False(File.Exists(Path.Combine(target, "tex", "b.png")))
        ' A missing OBJ makes the copy return False.
        Assert.False(ObjUtils.CopyObjWithFilesToDir(Path.Combine(src, "none.obj"), target))
    End Sub

    <Fact>
    Public Async Function ParsesProductDescriptionsIntoMasters() As Task
        Dim dir = TestEnv.NewDir("txt")
        Dim id = Guid.NewGuid()
        ' 4711.txt carries ID 4711, bad.txt cannot be parsed, and 12.txt carries ID 13, which does
        ' not match its file name.
        Dim good = Path.Combine(dir, "4711.txt"), bad = Path.Combine(dir, "bad.txt"), wrong = Path.Combine(dir, "12.txt")
        File.WriteAllText(good, $"ID=4711;GUID_={id};ObjectType=Flaeche;Name= Tisch ;Tags=Büro;CurrentCatalogue=A;State=veröffentlicht;FullVersion=ja;" &
                          "showLabel=True;showAreaLabel=False;Width=1200,4;Length=800;Height=750;OffsetPosZ=0;isSourceSink=False;saCheck=True;AreaType=Lager;Shadow=True;saUser=([1.5,2],[3,4])", Encoding.Default)
        File.WriteAllText(bad, "kaputt", Encoding.Default)
        File.WriteAllText(wrong, "ID=13;State=veröffentlicht;FullVersion=ja", Encoding.Default)

        Dim entries = Await ModelsTxtEntry.GetmodTxtEntriesAsync({good, bad, wrong})
        ' Entries are keyed by ID and only the good file is kept; the two errors come in the order
        ' of the inputs.
        Assert.Equal({4711}, entries.Keys)
        Assert.Equal({"[ERROR] txt beschädigt: " & bad, "[ERROR] " & wrong & " enthält falsche ExternalID: 13"}, ModelsTxtEntry.Errors)

        Dim m = ModelsTxtEntry.BuildMaster(entries(4711))
        Assert.Equal(id, m.Guid)
        ' Name is trimmed, and Width 1200,4 comes out as 1200.
        Assert.Equal("Tisch", m.Name)
        Assert.Equal({"Büro"}, m.Tags)
        Assert.Equal(1200, m.Width)
        Assert.True(m.IsCollisionObject)
        ' An unknown ObjectType makes BuildMaster throw, and reading IsPublished of an entry
        ' without State throws MissingMemberException.
        Assert.Throws(Of Exception)(Function() ModelsTxtEntry.BuildMaster(ModelsTxtEntry.GetEntryFromTxtLine("ID=1;ObjectType=Rakete")))
        Assert.Throws(Of MissingMemberException)(Function() ModelsTxtEntry.GetEntryFromTxtLine("ID=1").IsPublished)
    End Function

    <Fact>
    Public Async Function FaultyDescriptionsDoNotStopTheLoad() As Task
        Dim dir = TestEnv.NewDir("txt")
        ' twice has the same file name 1.txt in another folder and the same ID 1; noState has no
        ' State key.
        Dim good = Path.Combine(dir, "1.txt"), noState = Path.Combine(dir, "2.txt"), twice = Path.Combine(TestEnv.NewDir("txt"), "1.txt")
        File.WriteAllText(good, "ID=1;State=veröffentlicht;FullVersion=ja", Encoding.Default)
        File.WriteAllText(noState, "ID=2;FullVersion=ja", Encoding.Default)
        File.WriteAllText(twice, "ID=1;State=veröffentlicht;FullVersion=ja", Encoding.Default)

        ' The load goes on past the faulty files, returns only ID 1 and records one error.
        Assert.Equal({1}, (Await ModelsTxtEntry.GetmodTxtEntriesAsync({good, noState, twice})).Keys)
        ' This check and the exact list in the test above both expect Errors to hold only the
        ' messages of the latest load.
        Assert.Single(ModelsTxtEntry.Errors)
    End Function

    <Fact>
    Public Sub NamesAssetsAndKeepsTheCache()
        Dim cacheFile = Path.Combine(TestEnv.Root, "atvccache.xml") ' the cache lies in the settings' application-data folder
        ' Version 14 maps to .binl, 16 to .bin and 12 to no name.
        Assert.Equal("visioAsset.binl", DataObjectSerializer.VisioAssetFileName(14))
        Assert.Equal("visioAsset.bin", DataObjectSerializer.VisioAssetFileName(16))
        Assert.Equal("", DataObjectSerializer.VisioAssetFileName(12))
        Assert.Equal("Visio 15.0 Shapes", DataObjectSerializer.ClipFormat(15))

        Dim m As New Master(Guid.NewGuid(), "Unbekannt") With {.Angle = 22.5, .Width = 1500, .Length = 2}
        ' The hash joins GUID, angle, width and length with underscores, here 22.5, 1500 and 2.
        Assert.Equal(m.Guid.ToString() & "_22.5_1500_2", DataObjectSerializer.MasterHash(m))
        Assert.False(DataObjectSerializer.CacheEntryIsValid(m))
        ' EnforceCacheEntry writes the hash into atvccache.xml, and after that the entry counts as
        ' valid.
        DataObjectSerializer.EnforceCacheEntry(m)
        Assert.True(DataObjectSerializer.CacheEntryIsValid(m))
        Assert.Contains(DataObjectSerializer.MasterHash(m), File.ReadAllText(cacheFile))
        m.Width = 1600
        ' Changing Width changes the hash, so the stored entry no longer matches.
        Assert.False(DataObjectSerializer.CacheEntryIsValid(m))
    End Sub
End Class
