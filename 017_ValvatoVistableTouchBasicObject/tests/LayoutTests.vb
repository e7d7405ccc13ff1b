Imports Valvato.Vistable.Model
Imports Valvato.Vistable.Touch.BasicObject.LayoutObjectTypes
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes
Imports Valvato.Vistable.TypeLibrary.UserCellNames

''' <summary>
''' Tests how typed shapes become layout objects through BasicKeyedLayoutObjectCollection and how
''' BasicLayout saves and loads them, also from XML rewritten into the old namespaces. TypedShape
''' builds a 1000 mm by 500 mm shape whose Typ user cell holds the type and whose text is the type
''' followed by " text", so the objects can be told apart by their text. The save facts write into a
''' new temp folder, call Load before using Objects, save, and then compare GUIDs in order. The
''' legacy facts rewrite the saved XML entry with plain string replacements and read it with
''' DeserializeFromContent.
''' </summary>
Public Class LayoutTests

    Private Shared Function TypedShape(type As String, pinX As Double, Optional more As String = "") As String
        ' The type is quoted in the Typ cell; for "TextField" the shape text is "TextField text",
        ' which the text field object reads back as its Text.
        Return BasicObjectTests.ShapeXml(pinX, 1, "1000mm", "500mm", BasicObjectTests.UserXml(UserCells.Typ, """" & type & """") & more, "Text='" & type & " text'")
    End Function

    <Fact>
    Public Sub ShapesBecomeLayoutObjectsOfTheirType()
        ' The pins at 1, 3, 9 and 11 inches keep the four shapes apart on the page.
        Dim page = BasicObjectTests.OpenPage(TypedShape("Flaeche", 1) & TypedShape("TextField", 3) & TypedShape("KNOTEN", 9) & TypedShape("Gruppe", 11))
        Dim objects As New BasicKeyedLayoutObjectCollection()
        Dim result As New List(Of ILayoutObject)
        For Each shp As Microsoft.Office.Interop.Visio.Shape In page.Shapes
            ' The collection's indexer takes a wrapper and returns the layout object for that
            ' shape.
            result.Add(objects(New visTABLEBasicObject(shp)))
        Next

        Assert.IsType(Of PhysicalLayoutObject)(result(0))
        ' Width 1000 comes from the 1000mm width formula.
        Assert.Equal(1000, DirectCast(result(0), PhysicalLayoutObject).Width)
        Assert.Equal("TextField text", Assert.IsType(Of Model.TextField)(result(1)).Text)
        Assert.IsType(Of NetworkNode)(result(2))
        ' A group is made anew on each call and kept nowhere.
        Assert.IsType(Of PhysicalLayoutObject)(result(3))
        ' Four shapes give three kept objects, because the group is not kept.
        Assert.Equal(3, objects.Count)
        ' A second, new wrapper over the first shape returns the same instance, so the lookup does
        ' not depend on the wrapper object.
        Assert.Same(result(0), objects(New visTABLEBasicObject(page.Shapes(1))))
    End Sub

    <Fact>
    Public Sub LayoutIsSavedLoadedAndReadFromTheLegacyForm()
        ' No area object here: Mono writes its Serializable size in the CLR namespace, which the old-name mapping moves.
        Dim page = BasicObjectTests.OpenPage(TypedShape("KNOTEN", 1) & TypedShape("TextField", 3))
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString())
        IO.Directory.CreateDirectory(dir)
        ' Load runs first, on an empty folder, as in every layout test here before Objects is
        ' used.
        Dim layout As New BasicLayout(dir)
        layout.Load()
        Dim objects As New BasicKeyedLayoutObjectCollection()
        For Each shp As Microsoft.Office.Interop.Visio.Shape In page.Shapes
            layout.Objects.Add(objects(New visTABLEBasicObject(shp)))
        Next
        ' Save writes the entry named XmlZipEntryName into dir, which the legacy part below reads
        ' back as text.
        layout.Save()

        Dim loaded As New BasicLayout(dir)
        loaded.Load()
        ' The GUIDs are compared as sequences, so loading must keep the order of the objects.
        Assert.Equal(layout.Objects.Select(Function(o) o.Guid), loaded.Objects.Select(Function(o) o.Guid))
        Assert.Equal("TextField text", loaded.Objects.OfType(Of Model.TextField).Single().Text)

        ' The old form: the layout in the old namespace, its fields under their old names.
        Dim legacy As String = IO.File.ReadAllText(IO.Path.Combine(dir, BasicLayout.XmlZipEntryName)).
            Replace("http://schemas.valvato.de/vistable/v1/model", "http://schemas.datacontract.org/2004/07/visTABLEtouch.NET.LayoutObjectTypes").
            Replace("<Objects ", "<_objects ").Replace("</Objects>", "</_objects>").Replace("<Guid>", "<_guid>").Replace("</Guid>", "</_guid>")
        ' This layout has no folder and is filled only from the given content.
        Dim fromLegacy As New BasicLayout()
        fromLegacy.DeserializeFromContent(legacy)
        Assert.Equal(layout.Objects.Select(Function(o) o.Guid), fromLegacy.Objects.Select(Function(o) o.Guid))
    End Sub

    <Fact>
    Public Sub LayoutWithACameraIsSavedAndLoaded()
        Dim layout As New BasicLayout(IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString())).FullName)
        layout.Load()
        ' A camera has no shape behind it, so it is added directly as a layout object.
        layout.Objects.Add(New LayoutCamera())
        layout.Save()

        ' Loading the same instance again leaves exactly one object, as Single shows, so Load does
        ' not add to the objects already held.
        layout.Load()
        Assert.IsType(Of LayoutCamera)(layout.Objects.Single())
    End Sub

    <Fact>
    Public Sub OldLayoutWithAttributesLoads()
        Dim dir As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString())).FullName
        Dim layout As New BasicLayout(dir)
        layout.Load()
        ' Attributes are keyed by attribute name, and the key matches the attribute's Name.
        Dim machine As New Model.PhysicalLayoutObject(Guid.NewGuid(), "Unbekannt") With {.Attributes = New Dictionary(Of String, TypeLibrary.Primitives.ILayoutObjectAttribute)}
        machine.Attributes.Add("Farbe", New TypeLibrary.Structures.Attribute With {.Name = "Farbe", .Value = "rot"})
        layout.Objects.Add(machine)
        layout.Save()

        ' The old namespaces, longest first; the size is left out, as in the test above.
        Dim legacy As String = Text.RegularExpressions.Regex.Replace(IO.File.ReadAllText(IO.Path.Combine(dir, BasicLayout.XmlZipEntryName)), "<OriginalSafetySize.*?</OriginalSafetySize>", "", Text.RegularExpressions.RegexOptions.Singleline).
            Replace("http://schemas.valvato.de/vistable/typeLibrary/structures", "http://schemas.datacontract.org/2004/07/Valvato.Vistable.visTABLEtouch.Infrastructure.Structures").
            Replace("http://schemas.valvato.de/vistable/typeLibrary/primitives", "http://schemas.datacontract.org/2004/07/Valvato.Vistable.visTABLEtouch.Infrastructure.Primitives").
            Replace("http://schemas.valvato.de/vistable/typeLibrary", "http://schemas.datacontract.org/2004/07/Valvato.Vistable.visTABLEtouch.Infrastructure").
            Replace("http://schemas.valvato.de/vistable/v1/model", "http://schemas.datacontract.org/2004/07/visTABLEtouch.NET")
        ' The shorter typeLibrary namespace is a prefix of the two longer ones, so replacing it
        ' first would break them; the non-greedy Singleline pattern removes each
        ' OriginalSafetySize element, even across lines.
        Dim fromLegacy As New BasicLayout()
        fromLegacy.DeserializeFromContent(legacy)
        ' Reading "rot" back shows that the attribute types in the old namespaces are mapped to
        ' the current ones.
        Assert.Equal("rot", fromLegacy.Objects.OfType(Of Model.PhysicalLayoutObject).Single().Attributes("Farbe").Value)
    End Sub

End Class
