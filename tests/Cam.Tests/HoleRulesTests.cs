using System;
using System.Drawing;
using TALLENEX.Applications.Cam;
using TALLENEX.Shared.Geometry;
using TALLENEX.Shared.StruCad;
using Xunit;

namespace Cam.Tests
{
    public class HoleRulesTests
    {
        // A 300 deep, 150 wide I section: web 7.1, flanges 10.7 thick.
        internal static PieceView Piece()
        {
            Section section = new Section { Depth = 300, Width = 150, WebThickness = 7.1, FlangeThickness = 10.7 };
            return new PieceView(new Piece(section), ShapeType.IBeam);
        }

        static HoleView Hole(PieceView piece, HoleType type, double x, double y, double diameter)
        {
            // Start and end are the same point for a plain hole; a slot's end is set later through
            // SlotEndPosition.
            HoleView hole = new HoleView(piece, FaceType.WebFront, type, diameter, new Vector2(x, y), new Vector2(x, y), 0, 0, false);
            piece.GetProfileView(FaceType.WebFront).Holes.Add(hole);
            return hole;
        }

        [Fact]
        public void CountersinkAngleHeadAndDepthStayConsistent()
        {
            // A 22 hole with a 32 head at depth 5 widens by 5 on each side over depth 5: tan(half
            // angle) = 1, so 45° a side and 90° in all. The next assert is the inverse.
            Assert.Equal(90.0, HoleView.CalculateCountersunkAngleFromDepthAndHeadDiameter(5, 22, 32), 6);
            Assert.Equal(32.0, HoleView.CalculateCountersunkHeadDiameterFromDepthAndAngle(5, 22, 90), 6);

            // Making a hole countersunk gives half the web thickness as depth and a 90 degree head.
            HoleView hole = Hole(Piece(), HoleType.Regular, 100, 150, 22);
            // Depth becomes 7.1 / 2 = 3.55 and the head 22 + 2 × 3.55 = 29.1, the width a 90° cone
            // reaches at that depth.
            hole.HoleType = HoleType.CounterSunk;
            Assert.Equal(3.55, hole.Depth, 6);
            Assert.Equal(22 + 2 * 3.55, hole.HeadDiameter, 6);
            Assert.Equal(90.0, hole.CounterSunkAngle, 6);
            // A hole that already has a wider head keeps it; the angle follows the new depth.
            HoleView headed = new HoleView(Piece(), FaceType.WebFront, HoleType.Regular, 22, new Vector2(100, 150), new Vector2(100, 150), 0, 30, false);
            // Head 30 over depth 3.55 widens by 4 a side, so tan(half angle) = 4 / 3.55.
            headed.HoleType = HoleType.CounterSunk;
            Assert.Equal(HoleView.CalculateCountersunkAngleFromDepthAndHeadDiameter(3.55, 22, 30), headed.CounterSunkAngle, 6);

            // An entered angle gives the head; a new depth keeps the head and gives the angle.
            hole.CounterSunkAngle = 60;
            // 60° is a 30° half angle, so the head widens by 3.55 × tan 30° on each side.
            Assert.Equal(22 + 2 * 3.55 * Math.Tan(Math.PI / 6), hole.HeadDiameter, 6);
            // An entered angle of 200 is held to 170.
            hole.CounterSunkAngle = 200;
            Assert.Equal(170.0, hole.CounterSunkAngle, 6);
            hole.CounterSunkAngle = 90;
            // The head stays at 29.1, and the angle now comes from 3.55 of widening over depth
            // 5.55.
            hole.Depth = 5.55;
            Assert.Equal(22 + 2 * 3.55, hole.HeadDiameter, 6);
            Assert.Equal(HoleView.CalculateCountersunkAngleFromDepthAndHeadDiameter(5.55, 22, 29.1), hole.CounterSunkAngle, 6);

            // A head smaller than the hole is raised to it; bored holes keep angle 0.
            hole.HeadDiameter = 10;
            Assert.Equal(22.0, hole.HeadDiameter, 6);
            // Once the hole is bored, any angle set reads back as 0.
            hole.CountersunkBored = true;
            hole.CounterSunkAngle = 45;
            Assert.Equal(0.0, hole.CounterSunkAngle);
        }

        [Fact]
        public void SlotIsStoredAsLengthAndAngleAndFollowsTheHole()
        {
            // From (0,0) to (30,40) the slot is 50 long, at atan2(40, 30).
            HoleView slot = Hole(Piece(), HoleType.Slot, 0, 0, 22);
            slot.SlotEndPosition = new Vector2(30, 40);
            Assert.Equal(50.0, slot.SlotLength, 6);
            Assert.Equal(Math.Atan2(40, 30), slot.SlotAngleRadians, 6);

            // MoveHole shifts the centre by (10, 5), and the end follows by the same offset, to
            // (40, 45).
            slot.MoveHole(new PointF(10, 5));
            Assert.Equal(40.0, slot.SlotEndPosition.X, 4);
            Assert.Equal(45.0, slot.SlotEndPosition.Y, 4);

            // Pop marks never have a diameter.
            HoleView pop = Hole(Piece(), HoleType.PopMark, 0, 0, 22);
            Assert.Equal(0.0, (double)pop.Diameter);
        }

        [Fact]
        public void BoundsCoverTheHoleAndBothSlotEnds()
        {
            PieceView piece = Piece();
            // Radius 11 around (100, 50) gives x from 89 to 111 and y from 39 to 61.
            Assert.Equal(new RectangleF(89, 39, 22, 22), Hole(piece, HoleType.Regular, 100, 50, 22).GetBoundingRectangle());

            HoleView slot = Hole(piece, HoleType.Slot, 100, 50, 22);
            slot.SlotEndPosition = new Vector2(130, 50);
            // The slot adds its 30 of travel, so the width is 30 + 22 = 52.
            Assert.Equal(new RectangleF(89, 39, 52, 22), slot.GetBoundingRectangle());
            Vector2 offset;
            Assert.Equal(new RectangleF(89, 39, 52, 22), slot.GetBoundingRectangleNew(out offset));
            // offset.X equals the radius 11: the centre's 100 less the left edge's 89.
            Assert.Equal(11.0, offset.X, 4);

            // A square slot at 90 degrees: the body and square ends stand upright.
            HoleView square = Hole(piece, HoleType.SquareSlot, 100, 50, 20);
            // Half width 10 on each side of x = 100, and the square ends reach 10 past both
            // centres, so y runs from 40 to 90.
            square.SlotEndPosition = new Vector2(100, 80);
            RectangleF bounds = square.GetBoundingRectangle();
            Assert.Equal(90f, bounds.Left, 3);
            Assert.Equal(110f, bounds.Right, 3);
            Assert.Equal(40f, bounds.Top, 3);
            Assert.Equal(90f, bounds.Bottom, 3);
            // The first box spans y 35 to 95 and holds the slot; the second starts at 45, below
            // the slot's top at 40.
            Assert.True(square.ContainedBy(new RectangleF(85, 35, 30, 60)));
            Assert.False(square.ContainedBy(new RectangleF(85, 45, 30, 60)));
        }

        [Fact]
        public void HolesClashWhenCentreLinesComeCloserThanTheirRadii()
        {
            PieceView piece = Piece();
            // Centres 30 apart against radii 11 + 11 = 22, so a and b do not clash.
            HoleView a = Hole(piece, HoleType.Regular, 100, 100, 22);
            HoleView b = Hole(piece, HoleType.Regular, 130, 100, 22);
            Assert.False(a.IsClashing());
            HoleView slot = Hole(piece, HoleType.Slot, 200, 90, 18);
            slot.SlotEndPosition = new Vector2(200, 160);
            HoleView c = Hole(piece, HoleType.Regular, 215, 130, 14);
            // 15 from the slot's centre line, under 9 + 7: they clash.
            Assert.True(c.IsClashing());
            Assert.True(slot.IsClashing());
            // b is 30 from a and 70 from the slot's centre line, so it clashes with nothing.
            Assert.False(b.IsClashing());
            // A hole on another face never clashes with these.
            HoleView flange = new HoleView(piece, FaceType.TopFlange, HoleType.Regular, 22, new Vector2(100, 100), new Vector2(100, 100), 0, 0, false);
            piece.GetProfileView(FaceType.TopFlange).Holes.Add(flange);
            Assert.False(flange.IsClashing());
        }

        [Fact]
        public void HitTestFollowsTheHoleShape()
        {
            PieceView piece = Piece();
            HoleView round = Hole(piece, HoleType.Regular, 0, 0, 20);
            // Radius 10: (7, 7) is 9.9 from the centre and inside, while (8, 8) is 11.3 away and
            // outside.
            Assert.True(round.Intersects(new PointF(7, 7)));
            Assert.False(round.Intersects(new PointF(8, 8)));
            // The first rectangle's nearest point is (8, 0), 8 away; the second's is (8, 8), 11.3
            // away.
            Assert.True(round.Intersects(new RectangleF(8, -2, 5, 4)));
            Assert.False(round.Intersects(new RectangleF(8, 8, 5, 5)));

            // A pop mark is picked within its fixed radius of 10.
            HoleView pop = Hole(piece, HoleType.PopMark, 0, 0, 0);
            // (6, 6) is 8.5 from the mark, inside the fixed radius.
            Assert.True(pop.Intersects(new PointF(6, 6)));

            // A round slot from (0,0) to (30,30), diameter 10: a capsule.
            HoleView slot = Hole(piece, HoleType.Slot, 0, 0, 10);
            slot.SlotEndPosition = new Vector2(30, 30);
            // The distance from the line y = x is |x - y| / √2: (15, 19) is 2.8 away, inside
            // radius 5, and (15, 23) is 5.7 away, outside it.
            Assert.True(slot.Intersects(new PointF(15, 19)));
            Assert.False(slot.Intersects(new PointF(15, 23)));
            // Behind the start the round end applies: (-3, -3) is 4.2 from (0, 0) and inside,
            // while (-5, -5) is 7.1 away and outside.
            Assert.True(slot.Intersects(new PointF(-3, -3)));
            Assert.False(slot.Intersects(new PointF(-5, -5)));
            // The first rectangle's corner (17, 14) lies 2.1 from the line; the second's nearest
            // corner, (22, 9), lies 9.2 away.
            Assert.True(slot.Intersects(new RectangleF(17, 10, 4, 4)));
            Assert.False(slot.Intersects(new RectangleF(22, 5, 4, 4)));

            // A square slot at 45 degrees has square corners that a round one has not.
            HoleView square = Hole(piece, HoleType.SquareSlot, 0, 0, 10);
            square.SlotEndPosition = new Vector2(30, 30);
            // (-5.5, -1.5) lies 4.95 behind the start along the slot and 2.8 to its side, so it is
            // inside the square end. It is 5.7 from (0, 0), so it is outside the round end.
            Assert.True(square.Intersects(new PointF(-5.5f, -1.5f)));
            Assert.False(slot.Intersects(new PointF(-5.5f, -1.5f)));
            Assert.False(square.Intersects(new PointF(15, 23)));
            // This rectangle contains (-5.5, -1.5), so it hits the square end as well.
            Assert.True(square.Intersects(new RectangleF(-6f, -2f, 1, 1)));
            Assert.False(square.Intersects(new RectangleF(22, 5, 4, 4)));
        }
    }
}
