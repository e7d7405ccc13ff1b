/*
 * Checks that XmlAttributesUtils.GetXmlAttributes turns the XML in a shape's ATTRIBUTEXML user
 * cell into a list of name, value and unit entries. It also checks that the list is empty for a
 * shape without that cell and for a null shape. Each test opens a one-shape document in an
 * invisible Visio instance.
 */
using System.IO;
using Xunit;

namespace Valvato.Vistable.ObjectAttribute.Tests
{
    using Visio = Microsoft.Office.Interop.Visio;

    public class XmlAttributesUtilsTests
    {
        private static Visio.Shape OpenShape()
        {
            string path = Path.GetTempFileName();
            File.WriteAllText(path, "<VisioDocument><Page Name='P'><Shape Name='S'/></Page></VisioDocument>");
            return new Visio.InvisibleApp().Documents.OpenEx(path, 0).Pages[1].Shapes[1];
        }

        [Fact]
        public void AttributeXmlGivesListOfAttributes()
        {
            Visio.Shape shp = OpenShape();
            string cell = TypeLibrary.UserCellNames.UserCellName(TypeLibrary.UserCellNames.UserCells.ATTRIBUTEXML);
            Valvato.Vistable.Visio.Shape.WriteUserCellContent(shp, cell, false,
                "<InternalElement><Attribute Name=\"Length\" Unit=\"mm\"><Value>12</Value></Attribute>" +
                "<Attribute Name=\"Colour\" Unit=\"\"><Value>red</Value></Attribute></InternalElement>");

            var list = XmlAttributesUtils.GetXmlAttributes(shp);

            // The entries keep the order of the Attribute elements, and an empty Unit attribute
            // still yields an entry.
            Assert.Equal(2, list.Count);
            Assert.Equal("Length", list[0].Name);
            Assert.Equal("12", list[0].Value);
            Assert.Equal("mm", list[0].Unit);
            Assert.Equal("red", list[1].Value);
        }

        [Fact]
        public void ShapeWithoutAttributesGivesEmptyList()
        {
            Assert.Empty(XmlAttributesUtils.GetXmlAttributes(OpenShape()));
            Assert.Empty(XmlAttributesUtils.GetXmlAttributes(null));
        }
    }
}
