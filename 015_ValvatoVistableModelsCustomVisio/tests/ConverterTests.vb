Imports System.Reflection
Imports devDept.Eyeshot
Imports Valvato.Core
Imports Valvato.Vistable.Models.Core
Imports Valvato.Vistable.TypeLibrary.Models
Imports Converter = Valvato.Vistable.Models.CustomVisioAssetConverter.CustomVisioAssetConverter
Imports Visio = Microsoft.Office.Interop.Visio

Public Class ConverterTests

    ''' <summary>
    ''' Each call makes a fresh GUID-named folder under the temp path.
    ''' </summary>
    Private Shared Function NewDir() As String
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName
    End Function

    ''' <summary>The settings file names folders under home (the converter's start reads it too); the settings are read anew.</summary>
    Private Shared Sub PointSettings(home As String)
        Directory.CreateDirectory(Path.GetDirectoryName(PublicSettingsProperty.SettingsFile))
        ' home holds the application data, log, local repository, OBJ and stencil folders.
        File.WriteAllText(PublicSettingsProperty.SettingsFile, $"<PublicSettingsProperty><VttAppDataPath>{home}</VttAppDataPath><LoggingPath>{home}/log</LoggingPath>" &
                          $"<LocalModelRepoPath>{home}/models</LocalModelRepoPath><WavefrontPath>{home}/obj</WavefrontPath><VssPath>{home}/vss</VssPath></PublicSettingsProperty>")
        ' Reset reloads Settings from the file just written, so these folders apply to this
        ' process as well as to the converter process.
        PublicSettingsProperty.Reset()
    End Sub

    <Fact>
    Public Sub StartStopsAtTheLicenceCallOrAMissingSourceFolder()
        Dim home As String = NewDir()
        PointSettings(home)
        Dim logDir As String = Path.Combine(home, "log")
        Dim start = Function(source As String) As Integer
                        ' The executable sits next to the assembly that holds the Converter type
                        ' and runs under mono as its own process, with a fresh output folder each
                        ' time; its exit code is returned.
                        Dim exe As String = Path.Combine(Path.GetDirectoryName(GetType(Converter).Assembly.Location), "Valvato.Vistable.Models.CustomVisioAssetConverter.exe")
                        Dim psi As New ProcessStartInfo("mono", String.Format("""{0}"" -source ""{1}"" -output ""{2}""", exe, source, NewDir())) With {.UseShellExecute = False}
                        Using p As Process = Process.Start(psi)
                            p.WaitForExit()
                            Return p.ExitCode
                        End Using
                    End Function

        ' An existing but empty source folder reaches the licence call, which fails: the exit code
        ' is 1 and error.log contains a LicenseException.
        Assert.Equal(1, start(NewDir()))
        Assert.Contains("LicenseException", File.ReadAllText(Path.Combine(logDir, "error.log")))
        ' A source folder that does not exist also gives exit code 1, with "directory missing" in
        ' cvac.log.
        Assert.Equal(1, start(Path.Combine(home, "none", "vss")))
        Assert.Contains("directory missing", File.ReadAllText(Path.Combine(logDir, "cvac.log")))
    End Sub

    <Fact>
    Public Sub StencilsBecomeRepositoryMastersAndCatalogsBehindTheLicenceCall()
        PointSettings(NewDir())
        Dim settings = PublicSettingsProperty.Settings
        Directory.CreateDirectory(settings.WavefrontPath)
        ' This one-triangle Press.obj ends up in the master's folder through CreateObjAsset, which
        ' is given the shape's Data3 Press.wrl.
        File.WriteAllText(Path.Combine(settings.WavefrontPath, "Press.obj"), "v 0 0 0" & vbLf & "v 1 0 0" & vbLf & "v 0 1 0" & vbLf & "f 1 2 3" & vbLf)
        Directory.CreateDirectory(Path.Combine(settings.VttAppDataPath, "preview"))
        ' A one-byte preview carrying the external ID 42 in its name; the file list below expects
        ' it in the master's folder.
        File.WriteAllBytes(Path.Combine(settings.VttAppDataPath, "preview", "00042k.jpg"), {1})
        Dim repo As String = NewDir(), source As String = NewDir()
        ' catvc is a fixed folder under the temp path, and both the DWG export and the block file
        ' path point into it.
        Dim tmp As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "catvc")).FullName
        ' Two stencils in the Visio stand-in's XML form: a machine (with a safety outline and a legacy area) and a module.
        Dim machines As String = Path.Combine(source, "machines.vss"), mods As String = Path.Combine(source, "mods.vss")
        ' Press has width 2, height 1, type Maschine, external ID 42 and layer Maschinen, with a
        ' safety outline of width 3 and a legacy Flaeche area as child shapes.
        File.WriteAllText(machines, "<VisioDocument><Master Name='Press' Prompt='Presse'><Layer Name='Maschinen'/>" &
            "<Shape Type='2' Data3='Press.wrl' Layers='Maschinen'><Cell N='Width' F='2'/><Cell N='Height' F='1'/>" &
            "<Cell N='User.Typ' F='""Maschine""'/><Cell N='User.externalID' F='42'/>" &
            "<Shape Data2='Sicherheitsabstand'><Cell N='Width' F='3'/></Shape><Shape Data2='Flaeche'/></Shape></Master></VisioDocument>")
        ' Each part is a Flaeche shape at horizontal pin {0}; the module of width 3 holds two of
        ' them, at 0.5 and 2.5.
        Dim part As String = "<Shape><Cell N='PinX' F='{0}'/><Cell N='User.Typ' F='""Flaeche""'/></Shape>"
        File.WriteAllText(mods, "<VisioDocument><Master Name='Zelle' Prompt='Zelle A'><Shape Type='2'><Cell N='Width' F='3'/>" &
            "<Cell N='User.Typ' F='""modul""'/><Cell N='User.externalID' F='7'/>" & String.Format(part, 0.5) & String.Format(part, 2.5) & "</Shape></Master></VisioDocument>")

        ' The converter as Run leaves it before ProcessStencils: repository folder and Eyeshot's model set.
        Dim conv As New Converter()
        ' setField and step reach private fields and methods by name. Invoke returns Object, hence
        ' the CBool and CType around the results.
        Dim setField = Sub(name As String, value As Object) GetType(Converter).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(conv, value)
        Dim [step] = Function(name As String, args As Object()) GetType(Converter).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(conv, args)
        setField("repoPath", repo)
        setField("vpl", New ViewportLayout())
        Dim app As New Visio.InvisibleApp()
        ' The two flags, read-only and docked, are combined by adding their values.
        Dim openFlags As Short = Visio.VisOpenSaveArgs.visOpenRO + Visio.VisOpenSaveArgs.visOpenDocked

        ' Machine pass (the WPF DataObject of the shape and visioAsset.bin are left out: they need PresentationCore).
        Dim m As Visio.Master = app.Documents.OpenEx(machines, openFlags).Masters(1)
        app.DoCmd(1671)
        ' After the command a second document exists, and shapes are dropped on its first page.
        Dim page As Visio.Page = app.Documents(2).Pages(1)
        ' A Maschine type is not a module.
        Assert.False(CBool([step]("IsModule", {m})))
        [step]("PrepareMasterForDwgExport", {m})
        Assert.Equal(1, m.Shapes(1).Shapes.Count) ' the legacy area is gone, the safety outline is on its own layer
        Dim shp As Visio.Shape = page.Drop(m, 0, 0)
        shp.Master.Name = m.UniqueID
        ' The master is built from the stencil master together with the shape dropped at (0, 0).
        Dim item As Master = CType([step]("BuildNewMasterFromLegacyMaster", {m, shp}), Master)
        Assert.True(CBool([step]("ExportPageToDwgAndExtractBlocks", {page, Path.Combine(tmp, "machines.dwg")})))
        ' After the export, the safety layer is deleted from the page together with its shapes.
        page.Layers("valvato_vistable_safety").Delete(1)
        ' The block file ProcessStencils looks for.
        Dim blockFile As String = Path.Combine(tmp, "_" + item.Guid.ToString.ToUpper.Substring(0, 30).Replace("{", "") & ".dxf")
        ' The master's folder in the repository is named by its GUID.
        item.BasePath = Directory.CreateDirectory(Path.Combine(repo, item.Guid.ToString)).FullName
        Assert.True(CBool([step]("CreateGeoAsset", {item, blockFile})))
        Assert.True(CBool([step]("CreatePreviewAsset", {item, ""})))
        Assert.True(CBool([step]("CreateObjAsset", {shp.Data3, item})))
        item.Serialize(Path.Combine(repo, item.Guid.ToString, "master.xml"))
        ' The module flag is passed as the string False, and the stencil path names the catalog.
        Assert.True(CBool([step]("InsertIntoLibrary", {machines, New List(Of IMaster) From {item}, CStr(False)})))
        ' Ordinal order puts digits before upper case, upper case before the underscore, and the
        ' underscore before lower case. Hence 00042k.jpg, Press.obj, the block file, master.xml:
        ' the geometry, preview and OBJ steps each left their file in the folder.
        Assert.Equal({"00042k.jpg", "Press.obj", Path.GetFileName(blockFile), "master.xml"},
                     Directory.GetFiles(item.BasePath).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f, StringComparer.Ordinal))
        ' The exported block holds LINE entities.
        Assert.Contains("LINE", File.ReadAllText(blockFile))

        ' The drawing is closed before its stencil.
        app.Documents(2).Close()
        app.Documents(1).Close()

        ' Module pass, with the repository service ProcessStencils makes for the first module.
        Dim assets As String = Directory.CreateDirectory(Path.Combine(settings.VttAppDataPath, "assets")).FullName
        Valvato.Vistable.TypeLibrary.Storage.DataStorage(Of MasterCollection).Save(New MasterCollection(), Path.Combine(assets, "masters.xml"))
        Dim provider As New RepositoryProviderService()
        provider.SetV3Mode()
        provider.LoadAllMasters()
        setField("repoProvider", provider)
        Dim mm As Visio.Master = app.Documents.OpenEx(mods, openFlags).Masters(1)
        app.DoCmd(1671)
        ' The type modul marks a module.
        Assert.True(CBool([step]("IsModule", {mm})))
        Dim modItem As IMaster = Nothing
        ' Invoke wraps the step's exception in a TargetInvocationException, whose ToString
        ' includes the inner exception, so the PresentationCore check below still finds it.
        Dim ex = Record.Exception(Sub() modItem = CType([step]("ProcessModule", {mm}), IMaster))
        If ex Is Nothing Then
            ' On success the module's folder holds 00007.vtl, carrying external ID 7, and
            ' preview.png.
            Assert.True(File.Exists(Path.Combine(repo, modItem.Guid.ToString, "00007.vtl")))
            Assert.True(File.Exists(Path.Combine(repo, modItem.Guid.ToString, "preview.png")))
        Else
            ' Under Mono the module's bin file needs WPF's DataObject (017's SaveBin), so the step stops there.
            Assert.Contains("PresentationCore", ex.ToString())
            ' Without ProcessModule's result the master is built directly, so the library step
            ' below still runs.
            modItem = CType([step]("BuildNewMasterFromLegacyModule", {mm}), IMaster)
        End If
        ' Here the flag is the string True, which the catalog name below reflects.
        Assert.True(CBool([step]("InsertIntoLibrary", {mods, New List(Of IMaster) From {modItem}, CStr(True)})))

        Dim userLib As Library = Library.Deserialize(Path.Combine(repo, "user.models.library.xml"), Nothing)
        ' Each stencil becomes a catalog named after its file, with (modules) added for the module
        ' stencil, and each catalog holds its one master.
        Assert.Equal({"machines", "mods (modules)"}, userLib.Catalogs.Select(Function(c) c.Name))
        Assert.Equal({item.Guid}, userLib.Catalogs(0).Masters)
        Assert.Equal({modItem.Guid}, userLib.Catalogs(1).Masters)
    End Sub

End Class
