Imports System.Drawing
Imports devDept.Eyeshot
Imports devDept.Eyeshot.Entities
Imports devDept.Eyeshot.Translators
Imports devDept.Geometry
Imports devDept.Graphics
Imports Valvato.Vistable.Models.Core
Imports Valvato.Vistable.Models.Core.Utils

Public Class CadTests
    <Fact>
    Public Sub ReducesLinesToLongUniqueOnesAndShortOnesAtTheBox()
        Dim a As New Line(New Point3D(0, 0, 0), New Point3D(100, 0, 0))
        Dim reversed As New Line(New Point3D(100, 0, 0), New Point3D(0, 0, 0))
        Dim inner As New Line(New Point3D(50, 50, 0), New Point3D(52, 50, 0))
        Dim atBox As New Line(New Point3D(0, 50, 0), New Point3D(2, 50, 0))
        Dim top As New Line(New Point3D(0, 100, 0), New Point3D(100, 100, 0))
        ' a and reversed are the same segment in opposite directions. inner and atBox are both 2
        ' long, but atBox starts on x = 0, the edge of the 0..100 box spanned by a and top.
        Dim lines As New EntityList From {a, reversed, inner, atBox, top}

        ' The result keeps the input order and drops reversed and inner. atBox stays even though
        ' it is as short as inner, which is the box case the test name describes.
        Assert.Equal(New Entity() {a, atBox, top}, LineUtils.ReduceLines(lines).ToArray())
    End Sub

    <Fact>
    Public Sub KeepsSilhouettesAndOnlyLinesThatWidenThem()
        Dim square As New LinearPath(New Point3D(0, 0, 0), New Point3D(10, 0, 0), New Point3D(10, 10, 0), New Point3D(0, 10, 0), New Point3D(0, 0, 0)) With {.LayerName = "L1"}
        Dim innerEdge As New Line(New Point3D(2, 2, 0), New Point3D(8, 8, 0))
        Dim outerWire As New Circle(New Point3D(20, 5, 0), 1)
        Dim hlv As New HiddenLinesView(New Entity() {square, innerEdge, outerWire})
        ' DoWork computes the hidden-line result that GetRequiredLines and GetWires read
        ' afterwards.
        hlv.DoWork()

        Dim required = LineUtils.GetRequiredLines(hlv)
        ' The expected count is four lines for the square plus every wire the view reports, and
        ' the first of them keeps the square's layer L1.
        Assert.Equal(4 + hlv.GetWires().Length, required.Count)
        Assert.Equal("L1", required.First().LayerName)

        Dim segments As New List(Of Segment2D) From {New Segment2D(0, 0, 500, 300)}
        ' Scaled by 100, the box's X and Y extents 5 and 3 give 500 and 300, which match the
        ' segment, so this is True.
        Assert.True(LineUtils.CheckBoundingBox2D3D(segments, New Point3D(0, 0, 7), New Point3D(5, 3, 9), 100))
        ' A Y extent of 4 scales to 400 rather than 300, so the check fails.
        Assert.False(LineUtils.CheckBoundingBox2D3D(segments, New Point3D(0, 0, 0), New Point3D(5, 4, 0), 100))
    End Sub

    <Fact>
    Public Sub ReadsDxfAndCleansLayersStylesAndEntities()
        Dim dxf = Path.Combine(TestEnv.NewDir("dxf"), "a.dxf")
        ' The DXF declares layers Standard (line type DASHED) and Standard_, and style S1 on
        ' x.shx. It then holds a point, a zero-length line, a dashed line and a circle on
        ' Standard_; the empty last item ends the file with a line feed.
        File.WriteAllText(dxf, String.Join(vbLf,
            "0", "SECTION", "2", "TABLES", "0", "TABLE", "2", "LAYER",
            "0", "LAYER", "2", "Standard", "6", "DASHED", "0", "LAYER", "2", "Standard_", "0", "ENDTAB",
            "0", "TABLE", "2", "STYLE", "0", "STYLE", "2", "S1", "3", "x.shx", "0", "ENDTAB", "0", "ENDSEC",
            "0", "SECTION", "2", "ENTITIES",
            "0", "POINT", "8", "Standard", "10", "1", "20", "1", "30", "0",
            "0", "LINE", "8", "Standard", "10", "1", "20", "1", "30", "0", "11", "1", "21", "1", "31", "0",
            "0", "LINE", "8", "Standard", "6", "DASHED", "10", "0", "20", "0", "30", "0", "11", "5", "21", "0", "31", "0",
            "0", "CIRCLE", "8", "Standard_", "10", "0", "20", "0", "30", "0", "40", "2",
            "0", "ENDSEC", "0", "EOF", ""))
        Dim ra As New ReadAutodesk(dxf)
        ra.DoWork()

        DxxUtils.SetupReader(ra)
        ' After SetupReader, Standard comes out as Standard__ next to the unchanged Standard_, and
        ' the first layer's DASHED line type is gone.
        Assert.Equal({"Standard__", "Standard_"}, ra.Layers.Select(Function(l) l.Name))
        Assert.Null(ra.Layers.First().LineTypeName)
        ' The style's font becomes Tahoma and its font file name is removed.
        Assert.Equal("Tahoma", ra.TextStyles("S1").FontFamilyName)
        Assert.Null(ra.TextStyles("S1").FileName)
        ' Two of the four entities are kept, with the circle second, and the first kept one has
        ' lost its line type too.
        Dim valid = DxxUtils.GetValidEntities(ra)
        Assert.Equal(2, valid.Length)
        Assert.IsType(Of Circle)(valid(1))
        Assert.Null(valid(0).LineTypeName)
    End Sub

    <Fact>
    Public Sub ReplacesTexturesThatBreakRealtimeRules()
        Dim mats As New MaterialKeyedCollection From {
            New Material("odd") With {.TextureImage = New Bitmap(3, 4)},
            New Material("big") With {.TextureImage = New Bitmap(2048, 1)},
            New Material("ok") With {.TextureImage = New Bitmap(4, 1024)},
            New Material("plain")}

        ' Only the failing textures are reported: 3 x 4 is not a power of two and 2048 exceeds
        ' 1024, while 4 x 1024 and the material without a texture pass.
        Assert.Equal({"odd size is not power of two", "big size > 1024"}, MaterialUtils.VerifyMaterials(mats))
        ' The odd texture is replaced by a 1-pixel-wide image and the big one gets a 1-pixel-wide
        ' alpha map, while the valid texture keeps its width of 4.
        Assert.Equal(1, mats("odd").TextureImage.Width)
        Assert.Equal(1, mats("big").AlphaMapImage.Width)
        Assert.Equal(4, mats("ok").TextureImage.Width)
        ' Every material, plain included, ends with TextureImageOverExposure set.
        Assert.True(mats.All(Function(m) m.TextureImageOverExposure))
    End Sub

    <Fact>
    Public Sub MergesUnmaterialedBlockMeshesPerColour()
        Dim vpl As New ViewportLayout()
        Dim b As New Block("b")
        For Each c In {Color.Red, Color.Blue, Color.Red}
            ' The block gets three one-triangle meshes, two red and one blue, followed by a line.
            b.Entities.Add(New Mesh({New Point3D(0, 0, 0), New Point3D(1, 0, 0), New Point3D(0, 1, 0)}, {0, 1, 2}) With {.Color = c})
        Next
        b.Entities.Add(New Line(New Point3D(0, 0, 0), New Point3D(1, 1, 0)))
        vpl.Blocks.Add(b)

        Optimizer.OptimizeScene(vpl)
        ' After OptimizeScene the block holds the merged red mesh, the blue mesh and the line.
        Assert.Equal(3, b.Entities.Count)
        Dim red = DirectCast(b.Entities(0), Mesh)
        ' The second red mesh's triangle 0 1 2 becomes 3 4 5 because its vertices follow the first
        ' mesh's three.
        Assert.Equal({0, 1, 2, 3, 4, 5}, red.Triangles)
        ' One material per colour is added, and the first of them is the red mesh's.
        Assert.Equal(2, vpl.Materials.Count)
        Assert.Equal(red.MaterialName, vpl.Materials.First().Name)
    End Sub

    <Fact>
    Public Sub ReadsSafetyAreaAsClosedOutlineInMillimetres()
        Dim entry = ModelsTxtEntry.GetEntryFromTxtLine("ID=1;saUser=([1.5,2],[3,4])")
        ' Values are multiplied by 1000 (1.5 becomes 1500), and the outline is closed by repeating
        ' its first point. An empty saUser gives no points.
        Assert.Equal({New Point3D(1500, 2000, 0), New Point3D(3000, 4000, 0), New Point3D(1500, 2000, 0)}, ModelsTxtEntry.ReadSafetyArea(entry))
        Assert.Empty(ModelsTxtEntry.ReadSafetyArea(ModelsTxtEntry.GetEntryFromTxtLine("ID=1;saUser=")))
    End Sub
End Class
