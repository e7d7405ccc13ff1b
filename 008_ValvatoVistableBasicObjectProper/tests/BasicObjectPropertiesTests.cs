/*
 * Checks that VistableBasicObjectProperties reads height and display flags from a shape's user
 * cells, and that visTablePosition reads and writes the pin position. Each test opens a fresh
 * one-shape document, writes only the cells it needs, then builds the object under test.
 */
using System.IO;
using Xunit;

namespace Valvato.Vistable.BasicObjectProperties.Tests
{
    using Visio = Microsoft.Office.Interop.Visio;
    using Cells = Valvato.Vistable.TypeLibrary.UserCellNames;

    public class BasicObjectPropertiesTests
    {
        /// <summary>
        /// Writes a minimal Visio XML document to a temporary file and opens it in an invisible
        /// Visio instance; Visio collections are 1-based, so [1] is the first page and the first
        /// shape.
        /// </summary>
        private static Visio.Shape OpenShape()
        {
            string path = Path.GetTempFileName();
            File.WriteAllText(path, "<VisioDocument><Page Name='P'><Shape Name='S'/></Page></VisioDocument>");
            return new Visio.InvisibleApp().Documents.OpenEx(path, 0).Pages[1].Shapes[1];
        }

        private static void Write(Visio.Shape shp, Cells.UserCells cell, string formula)
        {
            Valvato.Vistable.Visio.Shape.WriteUserCellContent(shp, Cells.UserCellName(cell), true, formula);
        }

        [Fact]
        public void FlagsAndHeightAreReadFromUserCells()
        {
            Visio.Shape shp = OpenShape();
            // The test expects "12,6" to be read with a comma decimal and then rounded, so 12.6
            // gives a zHeight of 13.
            Write(shp, Cells.UserCells.height, "\"12,6\"");
            Write(shp, Cells.UserCells.is_collision_object, "1");
            Write(shp, Cells.UserCells.is_flow_object, "1");
            Write(shp, Cells.UserCells.show_title, "0");
            Write(shp, Cells.UserCells.AreaTextVisible, "1");
            var p = new VistableBasicObjectProperties(shp);

            Assert.Equal(13, p.zHeight);
            Assert.True(p.IsCollisionObject);
            Assert.True(p.IsFlowObject);
            Assert.False(p.CaptionVisible);
            Assert.True(p.AreaTxtVisible);
        }

        [Fact]
        public void MissingCellsGiveDefaults()
        {
            var p = new VistableBasicObjectProperties(OpenShape());

            Assert.Equal(0, p.zHeight);
            Assert.False(p.IsCollisionObject);
            Assert.False(p.IsFlowObject);
            Assert.True(p.CaptionVisible);
            Assert.False(p.AreaTxtVisible);
            Assert.True(p.ShadowVisible);
            Assert.True(p.IsTransparent);
        }

        [Fact]
        public void BadCellsGiveFallbacks()
        {
            Visio.Shape shp = OpenShape();
            Write(shp, Cells.UserCells.height, "\"abc\"");
            Write(shp, Cells.UserCells.Shadow, "\"yes\"");
            Write(shp, Cells.UserCells.is_flow_object, "\"x\"");
            var p = new VistableBasicObjectProperties(shp);

            // An unparsable height gives 1000, not the 0 of a missing cell, and an unparsable
            // Shadow gives false where a missing one gives true.
            Assert.Equal(1000, p.zHeight);
            Assert.False(p.ShadowVisible);
            Assert.False(p.IsFlowObject);
        }

        [Fact]
        public void PositionIsReadAndWritten()
        {
            Visio.Shape shp = OpenShape();
            IvisTablePosition pos = new visTablePosition(shp);
            pos.PinX = 254; // millimetres: 10 inches in the cell
            pos.PinY = 31.75;

            // ResultIU reads the raw cell in Visio's internal inches, so this checks the
            // conversion 254 / 25.4 = 10; the third argument compares to 9 decimal places.
            Assert.Equal(10, shp.get_Cells("PinX").ResultIU, 9);
            Assert.Equal(31.75, new visTablePosition(shp).PinY, 9);
        }
    }
}
