Imports Microsoft.Office.Interop.Visio
Imports Valvato.Vistable.TypeLibrary.Primitives
Imports Valvato.Vistable.TypeLibrary.UserCellNames

''' <summary>
''' Tests visTABLEBasicObject and the services beside it against pages built from XML text. OpenPage
''' wraps a page body in a document, saves it to a temp file and opens it; ShapeXml builds a shape
''' with a fresh unique ID, a pin in inches, a size formula and extra cells; UserXml builds one user
''' cell for it. The facts read size, angle, position, caption, colour, flow point and layer through
''' the wrapper and write size and position back, check that safety areas collide only on overlap,
''' check the read-only proxy on a shape hidden in 3D, and check that the picture cell becomes a
''' file.
''' </summary>
Public Class BasicObjectTests

    ''' <summary>A page of the Visio stand-in opened from its XML form, holding the given layers and shapes.</summary>
    Friend Shared Function OpenPage(content As String) As Page
        ' Each call takes a new temp file, so pages of different tests never share a document; the
        ' page returned is the first of that document.
        Dim path As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(path, "<VisioDocument><Page Name='P'>" & content & "</Page></VisioDocument>")
        Return New InvisibleApp().Documents.OpenEx(path, 0).Pages(1)
    End Function

    ''' <summary>A shape with a new unique ID, its box (inches) and further cells.</summary>
    Friend Shared Function ShapeXml(pinX As Double, pinY As Double, width As String, height As String, Optional more As String = "", Optional attributes As String = "") As String
        ' The doubled braces give literal braces around the upper-case GUID, and the invariant
        ' culture keeps a point in the pin values, so 1.5 is written as 1.5 even under a comma
        ' locale.
        Return String.Format(Globalization.CultureInfo.InvariantCulture,
            "<Shape UniqueID='{{{0}}}' {1}><Cell N='PinX' F='{2}'/><Cell N='PinY' F='{3}'/><Cell N='Width' F='{4}'/><Cell N='Height' F='{5}'/>{6}</Shape>",
            Guid.NewGuid().ToString().ToUpper(), attributes, pinX, pinY, width, height, more)
    End Function

    Friend Shared Function UserXml(cell As UserCells, formula As String) As String
        ' The formula goes in as it stands, so a text value must carry its own quotes, as the
        ' callers add them.
        Return "<Cell N='User." & UserCellName(cell) & "' F='" & formula & "'/>"
    End Function

    <Fact>
    Public Sub WrapsAShapeAndWritesSizeAndPositionBack()
        ' The shape has its pin at (2, 3) inches and a 1200 mm by 800 mm box, and it sits on the
        ' layer Moebel that the page declares first.
        Dim page = OpenPage("<Layer Name='Moebel'/>" & ShapeXml(2, 3, "1200mm", "800mm",
            "<Cell N='Angle' F='0.523598775598299'/><Cell N='FillForegnd' F='RGB(255,0,0)'/>" &
            UserXml(UserCells.CaptionVisible, "1") & UserXml(UserCells.AreaTxtVisible, "0") &
            UserXml(UserCells.FlowInX, "0,25") & UserXml(UserCells.FlowInY, "0.8"), "Layers='Moebel'"))
        Dim shp As Shape = page.Shapes(1)
        Dim vto As IVisioVisTABLEBasicObject = New visTABLEBasicObject(shp)
        Dim dimension As IDimensionType = vto

        Assert.Equal(1200, dimension.Width)
        Assert.Equal(800, dimension.Length)
        ' The Angle cell is in radians; 0.523598775598299 is pi/6, read back as 30 degrees to
        ' three decimals.
        Assert.Equal(30.0, dimension.Angle, 3)
        ' Position is in millimetres: pin 2 inches times 25.4 gives 50.8, and 3 inches gives 76.2.
        Assert.Equal(50.8, vto.Position.PinX, 6) ' mm
        Assert.Equal(76.2, vto.Position.PinY, 6)
        Assert.True(vto.Caption.Visible)
        Assert.False(vto.Area.Visible)
        ' RGB(255,0,0) reads as 255, with red in the lowest byte.
        Assert.Equal(255, vto.Color.LongValue)
        ' Comma decimals are read; a value outside -0.5..0.5 falls back to 0.
        Assert.Equal(0.25, vto.FlowPointIn.X)
        Assert.Equal(0.0, vto.FlowPointIn.Y)
        Assert.Equal("Moebel", vto.Layer.Name)
        Assert.True(vto.Layer.IsVisible)

        ' Writing goes back to the cells in inches: width 2000 mm becomes 2000/25.4, and PosX 127
        ' mm becomes PinX 127/25.4 = 5.
        dimension.Width = 2000
        CType(vto, IPositionType).PosX = 127
        Assert.Equal(2000 / 25.4, shp.Cells("Width").ResultIU, 6)
        Assert.Equal(5.0, shp.Cells("PinX").ResultIU)
    End Sub

    <Fact>
    Public Sub SafetyAreasCollideOnlyWhenTheyOverlap()
        ' Unit squares at (1,1) and (1.5,1.5) overlap by half a unit each way; the one at (5,5) is
        ' far from both.
        Dim page = OpenPage(ShapeXml(1, 1, "1", "1") & ShapeXml(1.5, 1.5, "1", "1") & ShapeXml(5, 5, "1", "1"))
        Dim a As IVisioVisTABLEBasicObject = New visTABLEBasicObject(page.Shapes(1))
        Dim b As IVisioVisTABLEBasicObject = New visTABLEBasicObject(page.Shapes(2))
        Dim c As IVisioVisTABLEBasicObject = New visTABLEBasicObject(page.Shapes(3))

        Assert.True(a.SafetyAreaObject.CollidesWithObject(b))
        Assert.False(a.SafetyAreaObject.CollidesWithObject(c))
    End Sub

    <Fact>
    Public Sub ProxyReadsAShapeHiddenIn3DWithoutPolygon()
        Dim page = OpenPage(ShapeXml(1, 1, "1", "1", UserXml(UserCells.HideIn3D, "1")))
        ' The proxy gets the wrapper only, so everything it reports comes through
        ' visTABLEBasicObject.
        Dim proxy As TypeLibrary.ILegacyVisioProxy = New Experimental.ReadonlyVisioEngineProxy(New visTABLEBasicObject(page.Shapes(1)))

        Assert.False(proxy.Visible3D)
        ' A shape with HideIn3D set is invisible in 3D and gives no vertices.
        Assert.Empty(proxy.VerticesRelative)
    End Sub

    <Fact>
    Public Sub PictureCellIsWrittenToAFile()
        Dim data As Byte() = {1, 2, 3, 4}
        ' The picture data cell holds the bytes as Base64 in quotes, as a text formula.
        Dim page = OpenPage(ShapeXml(1, 1, "1", "1", UserXml(UserCells.PictureData, """" & Convert.ToBase64String(data) & """")))

        ' Deserialize returns the path of the file it wrote.
        Dim path As String = ReadPictureFromShapeService.Deserialize(page.Shapes(1), "bild.png")

        Assert.Equal(data, IO.File.ReadAllBytes(path))
        ' A name leading out of the picture folder writes nothing.
        Assert.Equal("", ReadPictureFromShapeService.Deserialize(page.Shapes(1), "..\..\x.png".Replace("\"c, IO.Path.DirectorySeparatorChar)))
    End Sub

End Class
