Imports Valvato.Core
Imports Valvato.Vistable.ConvertToObjLibrary
Imports Valvato.Vistable.Modeloptimizer

''' <summary>
''' The library keeps one scene for the whole process, so all tests stay in this one class and run one after another.
''' </summary>
Public Class ModeloptimizerTests

    ''' <summary>
    ''' Each test gets its own GUID-named folder under the temp path, because xUnit creates a new
    ''' instance of the class for every test. That test's logs, inputs and OBJ output all go below
    ''' it.
    ''' </summary>
    Private ReadOnly dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath, "modeloptimizertests", Guid.NewGuid.ToString)).FullName

    ''' <summary>
    ''' Two shapes: Box is red, with two triangles over four points. Line has no appearance, and its
    ''' one face lists its two points twice each (0 0 1 1); that face is expected to come out as an
    ''' OBJ line.
    ''' </summary>
    Private Const Shapes As String = "#VRML V2.0 utf8" & vbLf &
        "DEF Box Shape { appearance Appearance { material Material { diffuseColor 1 0 0 } }" & vbLf &
        " geometry IndexedFaceSet { coord Coordinate { point [ 0 0 0, 1 0 0, 0 1 0, 0 0 2 ] } coordIndex [ 0 1 2 -1 0 1 3 -1 ] } }" & vbLf &
        "DEF Line Shape { geometry IndexedFaceSet { coord Coordinate { point [ 0 0 0, 1 1 1 ] } coordIndex [ 0 0 1 1 -1 ] } }" & vbLf

    ''' <summary>
    ''' The settings are process-wide, so every test points logging and OBJ output into its own
    ''' folder before it calls the library. The log folder is created here; the OBJ folder is left
    ''' to the conversion.
    ''' </summary>
    Public Sub New()
        PublicSettingsProperty.Settings.LoggingPath = Directory.CreateDirectory(Path.Combine(dir, "log")).FullName
        PublicSettingsProperty.Settings.WavefrontPath = Path.Combine(dir, "obj")
    End Sub

    ''' <summary>
    ''' WriteAllText without an encoding writes UTF-8 without a byte order mark, so a BOM reaches
    ''' the file only when the text itself starts with U+FEFF, as in the first test.
    ''' </summary>
    Private Function Write(name As String, text As String) As String
        Dim p = Path.Combine(dir, name)
        System.IO.File.WriteAllText(p, text)
        Return p
    End Function

    ''' <summary>
    ''' data starts as Nothing and goes through InitAt3D before ReadFile loads the file into it. The
    ''' Manager queries in the tests then read the scene of the file loaded last.
    ''' </summary>
    Private Function Load(file As String) As CAt3dData
        Dim data As CAt3dData = Nothing
        Manager.InitAt3D(data, "test")
        Manager.ReadFile(file, data, False, 1, False)
        Return data
    End Function

    <Fact>
    Public Sub ConvertFilesWritesRotatedObjPerWrlAndCountsMissingInput()
        ' a.wrl carries a byte order mark, an empty line after every line and a trailing dummy
        ' line. The asserts below expect the input to be rewritten so that it starts with '#'
        ' (byte 0x23) and holds no empty line.
        Dim a = Write("a.wrl", ChrW(&HFEFF) & Shapes.Replace(vbLf, vbLf & vbLf) & "dummy" & vbLf)
        Dim b = Write("b.wrl", Shapes.Replace("Box", "Other"))
        ' Item1 counts the inputs that failed and Item2 carries the message text; when both files
        ' convert, Item1 is 0.
        Dim result = Converter.GetInstance.ConvertFiles(New List(Of String) From {a, b})
        Assert.Equal(0, result.Item1)
        Assert.Equal(&H23, System.IO.File.ReadAllBytes(a)(0))
        Assert.DoesNotContain("", System.IO.File.ReadAllLines(a))
        ' The first OBJ line is skipped. The next ten must match in order: one o and one usemtl
        ' per shape, with the vertices and faces of Box.
        Dim obj = System.IO.File.ReadAllLines(Path.Combine(dir, "obj", "a.obj"))
        ' +90 degrees about X: (0 1 0) becomes (0 0 1) and (0 0 2) becomes (0 -2 0); the a a b b face becomes a line.
        Assert.Equal({"mtllib a.mtl", "o Box", "usemtl Box", "v 0 0 0", "v 1 0 0", "v 0 0 1", "v 0 -2 0", "f 1 2 3", "f 1 2 4", "o Line"}, obj.Skip(1).Take(10))
        ' OBJ indices run over the whole file from 1, so Box's four vertices take 1 to 4 and
        ' Line's two vertices become 5 and 6.
        Assert.Equal("l 5 6", obj.Last)
        ' Box's diffuseColor 1 0 0 becomes the Kd of its material in a.mtl.
        Assert.Contains("Kd 1 0 0", System.IO.File.ReadAllLines(Path.Combine(dir, "obj", "a.mtl")))
        Assert.Contains("o Other", System.IO.File.ReadAllLines(Path.Combine(dir, "obj", "b.obj")))

        Dim missing = Converter.GetInstance.ConvertFiles(New List(Of String) From {Path.Combine(dir, "none.wrl")})
        Assert.Equal(1, missing.Item1)
        ' A missing input counts as one failure, and its message contains "failed: ".
        Assert.Contains("failed: ", missing.Item2)
        ' An input that fails while its .obj from an earlier run is still there counts as failed as well.
        System.IO.File.Delete(b)
        Assert.Equal(1, Converter.GetInstance.ConvertFiles(New List(Of String) From {b}).Item1)
        ' The earlier b.obj still holds Other, so a failing input leaves the output of an earlier
        ' run in place.
        Assert.Contains("o Other", System.IO.File.ReadAllLines(Path.Combine(dir, "obj", "b.obj")))
    End Sub

    <Fact>
    Public Sub ConvertByFileExtensionObjToWrlAndUnknownOutput()
        ' This is the material file the OBJ below names: Green with Kd 0 1 0 and d 0.5, expected
        ' in the WRL as diffuseColor 0 1 0 transparency 0.5.
        Write("m.mtl", "newmtl Green" & vbLf & "Kd 0 1 0" & vbLf & "d 0.5" & vbLf)
        ' A path of a multiple of 8 bytes reaches the library as zero-terminated bytes all the same.
        Dim wrl = Path.Combine(dir, "m.wrl".PadLeft(5 + (8 - (dir.Length + 6) Mod 8) Mod 8, "m"c))
        ' The OBJ is written next to the WRL under the same base name. Its vertices come before o
        ' Part, and the test still expects the face under DEF Part.
        Dim obj = Write(Path.ChangeExtension(wrl, ".obj"), "mtllib m.mtl" & vbLf & "v 0 0 0" & vbLf & "v 1 0 0" & vbLf & "v 0 0 1" & vbLf & "o Part" & vbLf & "usemtl Green" & vbLf & "f 1 2 3" & vbLf)
        ' Inputs and outputs are paired by position. The expected result for a good pair is an
        ' empty string.
        Assert.Equal("", Manager.ConvertByFileExtension(New List(Of String) From {obj}, New List(Of String) From {wrl}))
        Dim text = System.IO.File.ReadAllText(wrl)
        Assert.StartsWith("#VRML V2.0 utf8", text)
        Assert.Contains("DEF Part Shape", text)
        Assert.Contains("diffuseColor 0 1 0 transparency 0.5", text)
        ' -90 degrees about X turns (0 0 1) into (0 1 0).
        Assert.Contains("0 1 0,", text)

        Dim unknown = Path.Combine(dir, "m.abc")
        ' An output extension the library does not know still returns an empty string, but it
        ' writes no file and leaves "SaveFile: outIndex unknown" in modeloptimizer.log in the log
        ' folder.
        Assert.Equal("", Manager.ConvertByFileExtension(New List(Of String) From {wrl}, New List(Of String) From {unknown}))
        Assert.False(System.IO.File.Exists(unknown))
        Assert.Contains("SaveFile: outIndex unknown", System.IO.File.ReadAllText(Path.Combine(dir, "log", "modeloptimizer.log")))
        ' A list of one input with an empty output list is refused with ArgumentException.
        Assert.Throws(Of ArgumentException)(Function() Manager.ConvertByFileExtension(New List(Of String) From {wrl}, New List(Of String)))
    End Sub

    <Fact>
    Public Sub WrlToObjFixPassKeepsOneCharacterLine()
        ' An empty scene writes nothing, so the fix pass runs over the OBJ already at the output path.
        Dim obj = Write("k.obj", "#" & vbLf & "f 1 1 2 2" & vbLf)
        ' k.obj holds a one-character comment line and a face with repeated indices, while the WRL
        ' holds only its header.
        Assert.Equal("", Manager.ConvertByFileExtension(New List(Of String) From {Write("k.wrl", "#VRML V2.0 utf8" & vbLf)}, New List(Of String) From {obj}))
        ' The rewritten OBJ keeps the one-character line and turns face 1 1 2 2 into line l 1 2,
        ' as happened to the Line shape in the first test.
        Assert.Equal({"#", "l 1 2"}, System.IO.File.ReadAllLines(obj))
    End Sub

    <Fact>
    Public Sub SceneQueriesOnLoadedFile()
        Dim data = Load(Write("q.wrl", Shapes))
        Assert.Equal(2, Manager.LayerCount)
        ' Layer names may end in NUL characters, so they are trimmed before comparing. The
        ' expected order is that of the DEF shapes in the file.
        Assert.Equal({"Box", "Line"}, Manager.Layers.Select(Function(l) l.Name.TrimEnd(ChrW(0))))
        ' Box's two triangles and Line's one face make 3.
        Assert.Equal(3, Manager.PolygonCount)
        Dim mm = Manager.CurrentSceneBoundsInMm(data)
        ' The points span 1 x 1 x 2, and the bounds come out multiplied by 1000. Z keeps the 2
        ' (2000), so no rotation is applied when a file is only loaded.
        Assert.Equal({1000.0, 1000.0, 2000.0}, {mm.X, mm.Y, mm.Z})
    End Sub

    <Fact>
    Public Sub ReadFileTakesUpperCaseObjExtension()
        Load(Write("u.OBJ", "v 0 0 0" & vbLf & "v 1 0 0" & vbLf & "v 0 1 0" & vbLf & "o Part" & vbLf & "f 1 2 3" & vbLf))
        ' The upper-case extension is still read as OBJ, and o Part names the layer even though
        ' the vertices come before it.
        Assert.Equal({"Part"}, Manager.Layers.Select(Function(l) l.Name.TrimEnd(ChrW(0))))
    End Sub

    <Fact>
    Public Sub IsTubularFindsLongZSideWhenXIsOverFiveTimesY()
        ' A 6 x 1 x 100 pole: X is over five times Y, but Z is the long side.
        Load(Write("t.wrl", "DEF Pole Shape { geometry IndexedFaceSet { coord Coordinate { point [ 0 0 0, 6 0 0, 0 1 100 ] } coordIndex [ 0 1 2 -1 ] } }"))
        Dim pole = Manager.Layers.Single()
        ' CalcSizeAndFaceCount fills in the layer's size and face count before the shape check
        ' runs on it.
        pole.CalcSizeAndFaceCount()
        Assert.True(Services.isTubular(pole, Nothing))
    End Sub

    <Fact>
    Public Sub IsPlaneFindsSquareSlab()
        ' The slab spans 10 x 10 x 0.5: two equal long sides and a thin third one.
        Load(Write("p.wrl", "DEF Slab Shape { geometry IndexedFaceSet { coord Coordinate { point [ 0 0 0, 10 0 0, 0 10 0.5 ] } coordIndex [ 0 1 2 -1 ] } }"))
        Dim slab = Manager.Layers.Single()
        slab.CalcSizeAndFaceCount()
        Assert.True(Services.isPlane(slab))
    End Sub

    <Fact>
    Public Sub AggressiveOptimizationRemovesSmallLayerAndReducesPolygons()
        ' A 10 x 10 x 10 body of 500 faces with a tiny triangle in its middle.
        Dim faces = String.Concat(Enumerable.Repeat("0 1 2 -1 3 4 5 -1 ", 250))
        ' Tiny spans only 0.01 around the centre point (5, 5, 5).
        Dim data = Load(Write("o.wrl", "DEF Body Shape { geometry IndexedFaceSet { coord Coordinate { point [ 0 0 0, 10 0 0, 0 10 0, 10 10 10, 0 10 10, 10 0 10 ] } coordIndex [ " & faces & "] } }" & vbLf &
            "DEF Tiny Shape { geometry IndexedFaceSet { coord Coordinate { point [ 5 5 5, 5.01 5 5, 5 5.01 5 ] } coordIndex [ 0 1 2 -1 ] } }"))
        Dim manager As New Manager
        ' -1 cannot be a polygon count, so the asserts fail if Done has not fired by the time
        ' PerformOptimization returns.
        Dim reported As Long = -1
        AddHandler manager.Done, Sub(count) reported = count
        manager.PerformOptimization(TypeLibrary.Compression.aggresive, data)
        ' VB names are case-insensitive, so Manager here is the local instance, and the shared
        ' Layers reached through it are the same as through the type. Tiny is gone and only Body
        ' stays.
        Assert.Equal({"Body"}, Manager.Layers.Select(Function(l) l.Name.TrimEnd(ChrW(0))))
        Assert.Equal(Manager.PolygonCount, reported)
        ' Fewer than Body's 500 faces remain, but at least one does.
        Assert.InRange(reported, 1, 499)
    End Sub

    <Fact>
    Public Sub LowOptimizationReportsDoneWhenOneRoundReachesItsTarget()
        ' A dense 2 x 2 x 2 part of 500 faces in a sparse 100 x 100 x 100 hall.
        Dim faces = String.Concat(Enumerable.Repeat("0 1 2 -1 ", 500))
        ' One triangle repeated 500 times makes the part dense, while the hall has only two faces
        ' spanning 100 units each way.
        Dim data = Load(Write("d.wrl", "DEF Hall Shape { geometry IndexedFaceSet { coord Coordinate { point [ 0 0 0, 100 0 0, 0 100 0, 100 100 100 ] } coordIndex [ 0 1 2 -1 1 2 3 -1 ] } }" & vbLf &
            "DEF Part Shape { geometry IndexedFaceSet { coord Coordinate { point [ 49 49 49, 51 49 49, 49 51 51 ] } coordIndex [ " & faces & "] } }"))
        Dim manager As New Manager
        Dim reported As Long = -1
        AddHandler manager.Done, Sub(count) reported = count
        manager.PerformOptimization(TypeLibrary.Compression.low, data)
        ' At the low level Done still fires, and it reports the final polygon count.
        Assert.Equal(Manager.PolygonCount, reported)
    End Sub

    <Fact>
    Public Sub LockBitmapWritesRowsAtTheirPaddedStride()
        ' 5 pixels at 24 bpp take 15 bytes, so each row is padded to 16.
        Using bm As New System.Drawing.Bitmap(5, 2, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
            Dim locked As New Manager.LockBitmap(bm)
            ' GetPixel is read after UnlockBits, so it sees what went back into the bitmap. Pixel
            ' (0, 1) starts the second row at byte 16, and red written at any other offset would
            ' fail the check.
            locked.LockBits()
            locked.SetPixel(0, 1, System.Drawing.Color.Red)
            locked.UnlockBits()
            Assert.Equal(System.Drawing.Color.Red.ToArgb, bm.GetPixel(0, 1).ToArgb)
        End Using
    End Sub

End Class
