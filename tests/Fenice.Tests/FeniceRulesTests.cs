/*
 * Tests each step on its own. The reader turns DSTV text into header, holes, stamps and marking
 * contours. Mapping gives section codes and hole faces, and tool codes are chosen by diameter from
 * Default.par. Marking lines are trimmed to the face limits. A par file that can't load makes Load
 * return false. Text is read through a StringReader, so no temp file is needed except for the par
 * tests.
 */
using System.IO;
using System.Linq;
using AC.DSTV;
using AC.DSTV.DstvUtility;
using ObteVel;
using ObteVel.Enums;
using ObteVel.Scribing;
using TALLENEX.DstvReader;
using Xunit;

namespace Fenice.Tests
{
    public class FeniceRulesTests
    {
        [Fact]
        public void ReaderReadsHeaderHolesTextsAndMarkingLines()
        {
            // The body holds a "**" comment, a plain and a slotted hole, a stamp, a two-point KO
            // contour, a single-point KO contour and a PU contour. A BO block after EN is appended
            // to prove that nothing past EN is read.
            DstvData data = DstvFileReader.Read(new StringReader(FeniceJobTests.Piece("U", "200.00", "75.00",
                "** a comment\n" +
                "BO\n  v   150.00s    50.00   22.00\n  o   250.00    40.00   18.00   0.00l  60.00   0.00  90.00\n" +
                "SI\n  v   400.00   100.00  0.00  10r C 1\n" +
                "KO\n  v   500.00   100.00   0.00\n       900.00   100.00   5.00\n  o   500.00    30.00   0.00\n" +
                "PU\n  u   700.00    30.00   0.00\n") + "BO\n  v   9.00   9.00   9.00\n"));

            DstvHeader header = data.Header;
            Assert.Equal(new[] { "C100", "D12", "1", "B1", "S355J2" },
                         new[] { header.OrderNumber, header.DrawingNumber, header.PhaseNumber, header.PieceNumber, header.SteelQuality });
            Assert.Equal(Shape.DSTV_U, header.Shape);
            Assert.Equal(2, header.Quantity);
            Assert.Equal(new[] { 4000.0, 200.0, 75.0, 10.0, 6.5, 18.0, 42.3 },
                         new[] { header.Length, header.ProfileHeight, header.ProfileWidth, header.FlangeThickness, header.WebThickness, header.RootRadius, header.WeightPerMetre });

            // Two holes, not three, confirm that the block after EN is ignored.
            Assert.Equal(2, data.Holes.Count);
            Assert.Equal(Face.Web, data.Holes[0].Face);
            Assert.Equal(150.0, data.Holes[0].X);
            // The "l" suffix on the second hole, followed by the slot values, makes it slotted.
            Assert.Equal(DstvHole.HoleType.Slotted, data.Holes[1].TypeOfHole);

            // The stamp text keeps its inner space, "C 1", rather than being split at it.
            Assert.Equal("C 1", data.StampLists.Single().Text);

            // PU is read as a marking contour as well, with its u face as FU.
            Assert.Equal(new[] { Face.Fv, Face.Fo, Face.FU }, data.MarkContours.Select(c => c.Face).ToArray());
            // The line with no face letter continues the first contour, and its third value (5.00)
            // becomes that point's Radius.
            Assert.Equal(2, data.MarkContours[0].MarkPoint.Count);
            Assert.Equal(5.0, data.MarkContours[0].MarkPoint[1].Radius);
        }

        /// <summary>
        /// Each section maps to its section code, and its holes on v, o, u, h to the machine faces.
        /// </summary>
        [Theory]
        [InlineData("I", "CP:I", "D B A D")]
        [InlineData("U", "CP:U", "C B A C")]
        [InlineData("L", "CP:L", "C A A B")]
        [InlineData("B", "CP:Undefined", "C B A D")]
        [InlineData("M", "CP:X", "C B A D")]
        public void SectionsMapToTheirSectionCodeAndFaces(string code, string sectionCode, string faces)
        {
            DstvData data = DstvFileReader.Read(new StringReader(FeniceJobTests.Piece(code, "200.00", "100.00",
                "BO\n  v   100.00   50.00   22.00\n  o   200.00   50.00   22.00\n  u   300.00   50.00   22.00\n  h   400.00   50.00   22.00\n")));

            var piece = new MapDstvPieceToFenicePiece(data, "C", "M", FeniceJobTests.DefaultMachine()).Map();

            // The code is kept without the "CP:" prefix. B maps to Undefined and M to X.
            Assert.Equal(sectionCode, "CP:" + piece.Profile._TextParameters["CP"]);
            // Faces are listed in hole order v, o, u, h. For I, v and h both become D. For L, o
            // and u both become A.
            Assert.Equal(faces, string.Join(" ", piece.HoleList.Select(h => h.Face.ToString())));
        }

        [Fact]
        public void ToolCodesComeFromTheParFileByDiameter()
        {
            DstvData data = DstvFileReader.Read(new StringReader(FeniceJobTests.Piece("B", "200.00", "12.00",
                "BO\n  v   100.00   50.00   20.00\n  v   200.00   50.00   22.00\n")));
            var piece = new MapDstvPieceToFenicePiece(data, "C", "M", FeniceJobTests.DefaultMachine()).Map();
            // Only the 22 hole is in HoleList, with TS22. The 20 hole produces no entry.
            Assert.Equal(new[] { "TS22" }, piece.HoleList.Select(h => h.Tool));
        }

        /// <summary>
        /// Marking lines are cut back 5 from the ends and kept clear of the I section's flanges and
        /// root radius on the web; on the flanges they stay inside the flange width.
        /// </summary>
        [Fact]
        public void ScribesAreTrimmedToTheFaceLimits()
        {
            // The first web line runs the full 0–4000 at Y 150. The second web line lies at Y 20,
            // close to a flange. The last line crosses the top flange from Y 0 to 150.
            DstvData data = DstvFileReader.Read(new StringReader(FeniceJobTests.Piece("I", "300.00", "150.00",
                "KO\n  v   0.00   150.00   0.00\n  v   4000.00   150.00   0.00\n" +
                "KO\n  v   100.00   20.00   0.00\n  v   200.00   20.00   0.00\n" +
                "KO\n  o   100.00   0.00   0.00\n  o   100.00   150.00   0.00\n")));

            var trimmed = new TrimScribes().TrimScribeContours(data, data.Header, 10, 5);

            // The web line at Y 20 falls inside the flange and root radius zone and is dropped,
            // which leaves two contours.
            Assert.Equal(2, trimmed.Count);
            // The ends are pulled in by 5: 0 becomes 5 and 4000 becomes 3995.
            Assert.Equal(new[] { 5.0, 3995.0 }, trimmed[0].MarkPoint.Select(p => p.X));
            Assert.Equal(Face.TopFlange, trimmed[1].Face);
            // On the flange, Y 0–150 is cut to 5–145 inside the 150 width.
            Assert.Equal(new[] { 5.0, 145.0 }, trimmed[1].MarkPoint.Select(p => p.Y));
        }

        [Fact]
        public void ParFileThatFailsToLoadReturnsFalse()
        {
            string bad = Path.GetTempFileName();
            // This XML holds only output options, which is not enough for Load to succeed.
            File.WriteAllText(bad, "<MachineParameters><OutputOptions OutputScribeData=\"yes\" /></MachineParameters>");
            try
            {
                Assert.False(new ParseXMLFile().Load(bad));
                // A missing file also gives false rather than an exception.
                Assert.False(new ParseXMLFile().Load(bad + ".missing"));
            }
            finally
            {
                File.Delete(bad);
            }
        }
    }
}
