/*
 * Tests the Shape and Layer helpers against a page opened from XML written to a temporary file.
 * Each test calls OpenPage for a fresh page, so no state carries over between tests.
 */
using System.IO;
using Xunit;
namespace Valvato.Vistable.Visio.Tests
{
    using Visio = Microsoft.Office.Interop.Visio;

    public class VisioTests
    {
        // A page with one shape on layer "A", opened from the stand-in's XML form.
        private static Visio.Page OpenPage()
        {
            string path = Path.GetTempFileName();
            File.WriteAllText(path, "<VisioDocument><Page Name='P'><Layer Name='A'/><Layer Name='B'/>" +
                "<Shape Name='S' Layers='A;B'><Cell N='Width' F='50.8mm'/><Cell N='Height' F='1.5'/></Shape></Page></VisioDocument>");
            return new Visio.InvisibleApp().Documents.OpenEx(path, 0).Pages[1];
        }

        [Fact]
        public void WidthAndHeightAreInInches()
        {
            Visio.Shape shp = OpenPage().Shapes[1];
            // 50.8 mm is 50.8 / 25.4 = 2 inches. The height 1.5 has no unit and reads back as 1.5.
            Assert.Equal(2f, Shape.Width(shp), 4);
            Assert.Equal(1.5f, Shape.Height(shp), 4);
            // A null shape yields 0 instead of throwing.
            Assert.Equal(0f, Shape.Width(null));
        }

        [Fact]
        public void CreateLayerAndMoveShapeOntoIt()
        {
            Visio.Page page = OpenPage();
            Assert.False(Layer.LayerExists(page, "C"));
            Assert.True(Layer.CreateLayerOnPage(page, "C"));
            Assert.True(Layer.LayerExists(page, "C"));
            // Layer lookup is case-sensitive, so "c" is not found after creating "C".
            Assert.False(Layer.LayerExists(page, "c"));
            Assert.False(Layer.CreateLayerOnPage(page, ""));

            Visio.Shape shp = page.Shapes[1];
            // Layer "D" does not exist yet. Placing the shape creates it and replaces both A and
            // B, leaving one layer.
            Layer.PlaceShapeOnLayer(shp, "D");
            Assert.Equal(1, shp.LayerCount);
            Assert.Equal("D", shp.get_Layer(1).Name);
            Assert.True(Layer.LayerExists(page, "D"));
        }

        [Fact]
        public void UserCellIsWrittenAndRead()
        {
            Visio.Shape shp = OpenPage().Shapes[1];
            // A missing cell returns the supplied default.
            Assert.Equal("none", Shape.ReadUserCellContent(shp, "x", false, "none"));
            Assert.True(Shape.WriteUserCellContent(shp, "x", false, "a\"b"));
            Assert.Equal("a\"b", Shape.ReadUserCellContent(shp, "x"));
            // With the third argument true, the value comes back quoted and its inner quote is
            // doubled.
            Assert.Equal("\"a\"\"b\"", Shape.ReadUserCellContent(shp, "x", true));
            Assert.True(Shape.WriteUserCellContent(shp, "x", true, "12", true, true));
            Assert.Equal("12", Shape.ReadUserCellContent(shp, "x", false, "", true));
            // A cell name containing a space throws CellAddException.
            Assert.Throws<CellAddException>(() => Shape.WriteUserCellContent(shp, "a b", false, "1"));
        }
    }
}
