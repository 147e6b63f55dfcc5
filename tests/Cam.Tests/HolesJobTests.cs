/*
 * Reads a DSTV piece held in a string and checks that its holes land on the right faces, with the
 * right bounds and clashes. The BO block gives three web holes ("v") and one top flange hole
 * ("o"). The first two web holes are 22 across with centres 20 apart, so they overlap.
 */
using System.IO;
using System.Linq;
using AC.DSTV;
using TALLENEX.Applications.Cam;
using TALLENEX.DstvReader;
using Xunit;

namespace Cam.Tests
{
    public class HolesJobTests
    {
        const string Piece = @"ST
  ORDER-17
  DWG-204
  2
  B12
  S355JR
  4
  IPE300
  I
  2500.00
  300.00
  150.00
  10.70
  7.10
  15.00
BO
  v    400.00s  150.00  22.00   0.00
  v    420.00s  150.00  22.00   0.00
  o    100.00s   40.00  18.00   0.00
  v    700.00s  150.00  18.00   0.00l  60.00   0.00  90.00
EN
";

        [Fact]
        public void DstvPieceGivesHolesOnTheirFacesWithBoundsAndClashes()
        {
            // Depth and flange thickness come from the header values 300.00 and 10.70.
            PieceView piece = new PieceView(DstvFileReader.Read(new StringReader(Piece)));
            Assert.Equal(ShapeType.IBeam, piece.ShapeType);
            Assert.Equal(300.0, piece.OriginalPiece.Section.Depth);
            Assert.Equal(10.7, piece.GetProfileView(FaceType.TopFlange).PlateDepth);

            HoleView[] web = piece.GetProfileView(FaceType.WebFront).Holes.ToArray();
            Assert.Equal(3, web.Length);
            Assert.True(web[0].IsClashing());
            Assert.False(piece.GetProfileView(FaceType.TopFlange).Holes.Single().IsClashing());

            // The slot stands upright: 60 between its end centres, 18 wide.
            HoleView slot = web[2];
            Assert.Equal(HoleType.Slot, slot.HoleType);
            Assert.False(slot.IsClashing());
            var bounds = slot.GetBoundingRectangle();
            // Centre (700, 150), 60 long along y and 18 wide: left 700 - 9 = 691, top 150 - 9 =
            // 141, height 60 + 18 = 78.
            Assert.Equal(691f, bounds.Left, 3);
            Assert.Equal(141f, bounds.Top, 3);
            Assert.Equal(18f, bounds.Width, 3);
            Assert.Equal(78f, bounds.Height, 3);
        }
    }
}
