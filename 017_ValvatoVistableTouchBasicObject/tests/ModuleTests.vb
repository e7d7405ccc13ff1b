Imports Valvato.Vistable.Models.Core
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes
Imports Valvato.Vistable.TypeLibrary.UserCellNames

Public Class ModuleTests

    <Fact>
    Public Sub LayoutItemsBecomeAModuleBundle()
        ' RepositoryProviderService resets the settings, so their default folder is a temp one.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString()))
        Valvato.Core.PublicSettingsProperty.Reset()
        Dim repo As String = IO.Directory.CreateDirectory(Valvato.Core.PublicSettingsProperty.Settings.LocalModelRepoPath).FullName
        Valvato.Vistable.TypeLibrary.Storage.DataStorage(Of MasterCollection).Save(New MasterCollection(), IO.Path.Combine(repo, "masters.xml"))
        Dim flaeche As String = BasicObjectTests.UserXml(UserCells.Typ, """Flaeche""")
        Dim page = BasicObjectTests.OpenPage(BasicObjectTests.ShapeXml(1, 1, "1", "1", flaeche) & BasicObjectTests.ShapeXml(3, 1, "1", "1", flaeche))
        Dim selection As New List(Of ILayoutObject)
        For Each shp As Microsoft.Office.Interop.Visio.Shape In page.Shapes
            selection.Add(New Valvato.Vistable.Model.PhysicalLayoutObject(Guid.Parse(shp.UniqueID(1)), "Flaeche"))
        Next
        Dim dir As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString())).FullName

        Dim result As Boolean
        Dim ex = Record.Exception(Sub() result = ModuleManipulator.LayoutItemsToAssets(page, New RepositoryProviderService(), dir, selection))

        Assert.True(IO.File.Exists(IO.Path.Combine(dir, "module.png")))
        If ex IsNot Nothing Then
            ' Under Mono the bin file's WPF DataObject can't be made; the drawing was saved before.
            Assert.Contains("PresentationCore", ex.ToString())
            Assert.True(IO.File.Exists(IO.Path.Combine(dir, "module.vsd")))
        Else
            Assert.True(result)
            Assert.Equal({"LayoutData.v1.xml", "module.vsd"}, Valvato.Core.IO.Zip.ContentList(IO.Path.Combine(dir, "module.vtl")).OrderBy(Function(n) n))
        End If
    End Sub

End Class
