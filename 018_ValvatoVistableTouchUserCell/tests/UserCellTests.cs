/*
 * Checks the UserCell helpers: reading a cell's value or formula form with a default, writing a
 * cell that adds its row, a read cache that holds until ResetCache, and logging of a failed write.
 * Each test opens a fresh document whose shape already holds the user cells v, f and c.
 */
using System.IO;
using Xunit;
namespace Valvato.Vistable.Touch.UserCell.Tests
{
    using Visio = Microsoft.Office.Interop.Visio;

    public class UserCellTests
    {
        private static Visio.Shape OpenShape()
        {
            string path = Path.GetTempFileName();
            // &apos; is the XML escape for an apostrophe, so cells v and f both hold the formula
            // "it''s", with the apostrophe doubled.
            File.WriteAllText(path, "<VisioDocument><Page Name='P'><Shape Name='S'>" +
                "<Cell N='User.v' F='\"it&apos;&apos;s\"'/><Cell N='User.f' F='\"it&apos;&apos;s\"'/><Cell N='User.c' F='\"old\"'/>" +
                "</Shape></Page></VisioDocument>");
            return new Visio.InvisibleApp().Documents.OpenEx(path, 0).Pages[1].Shapes[1];
        }

        [Fact]
        public void ReadsValueAndFormulaForms()
        {
            Visio.Shape shp = OpenShape();
            // The flag picks the form: false returns the text with the doubled apostrophe as
            // stored, and true returns it with the pair reduced to one.
            Assert.Equal("it''s", UserCell.LeseNutzerZelle(shp, "v", false));
            Assert.Equal("it's", UserCell.LeseNutzerZelle(shp, "f", true));
            Assert.Equal("def", UserCell.LeseNutzerZelle(shp, "missing", false, "def"));
            Assert.Equal("def", UserCell.LeseNutzerZelle(null, "v", false, "def"));
        }

        [Fact]
        public void WriteCreatesTheRow()
        {
            Visio.Shape shp = OpenShape();
            Assert.Equal(true, UserCell.SchreibeNutzerZelle(ref shp, "n", false, "\"5\""));
            Assert.Equal("5", Valvato.Vistable.Visio.Shape.ReadUserCellContent(shp, "n"));
            Assert.Equal("5", UserCell.LeseNutzerZelle(shp, "n", false));
        }

        [Fact]
        public void CacheServesSecondReadUntilReset()
        {
            Visio.Shape shp = OpenShape();
            Assert.Equal("old", UserCell.LeseNutzerZelle(shp, "c", false));
            shp.get_Cells("User.c").Formula = "\"new\"";
            // The formula was changed on the shape, but the second read still gives the old text
            // from the cache.
            Assert.Equal("old", UserCell.LeseNutzerZelle(shp, "c", false));
            UserCell.ResetCache();
            Assert.Equal("new", UserCell.LeseNutzerZelle(shp, "c", false));
        }

        [Fact]
        public void FailedWriteIsLogged()
        {
            string dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Directory.CreateDirectory(dir);
            Valvato.Core.PublicSettingsProperty.Settings.LoggingPath = dir;
            Visio.Shape shp = OpenShape();
            // The test expects a name containing a space to be refused, giving false, and
            // CellAddException to be written to UserCell.log in the logging directory set above.
            Assert.Equal(false, UserCell.SchreibeNutzerZelle(ref shp, "a b", false, "1"));
            Assert.Contains("CellAddException", File.ReadAllText(Path.Combine(dir, "UserCell.log")));
        }
    }
}
