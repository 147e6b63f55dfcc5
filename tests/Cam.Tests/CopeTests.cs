using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Threading;
using TALLENEX.Applications.Cam;
using TALLENEX.Shared.Geometry;
using TALLENEX.Shared.StruCad;
using Xunit;

namespace Cam.Tests
{
    public class CopeTests
    {
        static Cope Beam(ShapeType shape = ShapeType.IBeam)
        {
            var section = new Section { Depth = 300, Width = 150, FlangeThickness = 10, WebThickness = 8 };
            return new Cope(new PieceView(new Piece(section), shape), 3000);
        }

        /// <summary>
        /// Adds the library pattern with this ID on the given side. With no cope passed, each call
        /// cuts a new beam, so copes only share a beam when the same cope is passed in.
        /// </summary>
        static CopeParameters Cut(string id, CopeSide side, Cope cope = null)
        {
            return (cope ?? Beam()).AddCope(CopeLibrary.Instance.GetPattern(id), side);
        }

        /// <summary>
        /// Parses the expression against the cut's pattern under the fixed name "x", then maps it
        /// onto that cut so its get, set and associated-edge calls act on the cut's edges.
        /// </summary>
        static CopeEdgeComponent Component(CopeParameters cp, string expression)
        {
            var component = new CopeEdgeComponent("x", expression, cp.Pattern);
            component.MapToCope(cp);
            return component;
        }

        [Fact]
        public void CopeCutWithVariablesWritesABlockThatRestoresIt()
        {
            Cope cope = Beam();
            // Two copes on one beam, one on each end, so the round trip has to keep both their
            // order and their sides.
            CopeParameters top = Cut(CopeLibrary.IDNotchSquareRatholeWebFrontTop_I, CopeSide.Left, cope);
            CopeParameters centre = Cut(CopeLibrary.IDNotchCentreRathole_WF_Full_I, CopeSide.Right, cope);
            // Snapshot as strings: the comparison after the variable changes needs the old
            // outline's text.
            var before = cope.EdgesForFace(FaceType.WebFront, CopeSide.Left).Select(e => e.ToString()).ToList();
            // Only the variables are set and nothing is rebuilt explicitly, yet the next
            // EdgesForFace call returns a different outline.
            top.Variables["a"].Value = 120;
            top.Variables["b"].Value = 55;
            centre.Variables["c"].Value = 90;
            var after = cope.EdgesForFace(FaceType.WebFront, CopeSide.Left);
            Assert.NotEqual(before, after.Select(e => e.ToString()).ToList());
            // the notch: 55 down from the top, 120 + round into the web; the rear face carries the pair
            Assert.Equal(new Vector2(130, 300), after[0].Start);
            Assert.Equal(new Vector2(0, 235), after[2].End);
            Assert.Equal(new Vector2(130, 55), cope.EdgesForFace(FaceType.WebRear, CopeSide.Left)[1].End);
            // the top flange over the notch is cut away
            Assert.Equal(new Vector2(130, 150), cope.EdgesForFace(FaceType.TopFlange, CopeSide.Left)[0].Start);

            // Every written line carries the "** " marker, so the block can sit among other DSTV
            // comment lines.
            List<string> lines = new CopeCommentBlock(cope).CommentLineStrings;
            Assert.All(lines, l => Assert.StartsWith("** ", l));
            // The block is framed by an unrelated comment before it and an ST line after it; the
            // restored beam still gets exactly the two copes.
            var file = new List<string> { "** a DSTV comment" };
            file.AddRange(lines);
            file.Add("ST");

            Cope restored = Beam();
            // The fresh beam must get both copes in the original order and sides, variables equal
            // to six decimals, and the same left web front outline.
            List<CopeParameters> copes = restored.AddCopes(new CopeCommentBlock(file));
            Assert.Equal(new[] { CopeLibrary.IDNotchSquareRatholeWebFrontTop_I, CopeLibrary.IDNotchCentreRathole_WF_Full_I }, copes.Select(c => c.Pattern.ID).ToArray());
            Assert.Equal(new[] { CopeSide.Left, CopeSide.Right }, copes.Select(c => c.CopeSide).ToArray());
            Assert.Equal(120, copes[0].Variables["a"].Value, 6);
            Assert.Equal(55, copes[0].Variables["b"].Value, 6);
            Assert.Equal(90, copes[1].Variables["c"].Value, 6);
            Assert.Equal(after.Select(e => e.ToString()), restored.EdgesForFace(FaceType.WebFront, CopeSide.Left).Select(e => e.ToString()));
        }

        [Fact]
        public void BlockWrittenUnderACommaCultureReadsBackUnderADotCulture()
        {
            // Saves the thread culture so the finally block can restore it; otherwise de-DE would
            // stay set for later tests on this thread.
            CultureInfo culture = Thread.CurrentThread.CurrentCulture;
            try
            {
                // de-DE writes 55.5 with a decimal comma, so reading it back as 55.5 under en-US
                // shows that the block is written and parsed independently of culture.
                Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
                Cope cope = Beam();
                Cut(CopeLibrary.IDNotchSquareRatholeWebFrontTop_I, CopeSide.Left, cope).Variables["b"].Value = 55.5;
                var file = new List<string>(new CopeCommentBlock(cope).CommentLineStrings);

                Thread.CurrentThread.CurrentCulture = new CultureInfo("en-US");
                List<CopeParameters> copes = Beam().AddCopes(new CopeCommentBlock(file));
                Assert.Equal(55.5, copes[0].Variables["b"].Value, 6);
            }
            finally
            {
                Thread.CurrentThread.CurrentCulture = culture;
            }
        }

        [Fact]
        public void CatalogueHoldsEveryFamilyAndChecksIDsAndVariableNames()
        {
            var patterns = CopeLibrary.Instance.Patterns;
            // The library holds 91 patterns, and each of the six shapes is listed by at least one
            // pattern that is not read-only.
            Assert.Equal(91, patterns.Count);
            foreach (ShapeType shape in new[] { ShapeType.IBeam, ShapeType.Channel, ShapeType.Angle, ShapeType.TSection, ShapeType.RectangularHollow, ShapeType.Plate })
                Assert.Contains(patterns, p => p.Profiles.Contains(shape) && !p.HasFlag(CopePattern.Flags.ReadOnly));
            // The bottom mid-notch pattern is offered on the bottom side alone.
            Assert.Contains(patterns, p => p.ID == CopeLibrary.IDMidNotchRatholeWebBot_B && p.Sides.SequenceEqual(new[] { CopeSide.Bot }));

            // IDs are checked case-sensitively: the same ID in lower case fails, as do null and
            // the test ID, while the unknown-cut ID passes.
            Assert.True(CopeLibrary.IsValidCopePatternID("NotchSquareBotFlangeTop_Partial_I"));
            Assert.True(CopeLibrary.IsValidCopePatternID(CopeLibrary.IDUnknownCut));
            Assert.False(CopeLibrary.IsValidCopePatternID(CopeLibrary.IDTest));
            Assert.False(CopeLibrary.IsValidCopePatternID("notchsquarebotflangetop_partial_i"));
            Assert.False(CopeLibrary.IsValidCopePatternID(null));
            // Single lower-case letters such as n, s and the Greek θ pass as variable names, but o
            // and capital A do not.
            Assert.True(CopeLibrary.IsValidVarName("n"));
            Assert.True(CopeLibrary.IsValidVarName("s"));
            Assert.True(CopeLibrary.IsValidVarName("θ"));
            Assert.False(CopeLibrary.IsValidVarName("o"));
            Assert.False(CopeLibrary.IsValidVarName("A"));
        }

        [Fact]
        public void CopeOnlyOnTheSidesAndShapesOfItsPattern()
        {
            Assert.Throws<ArgumentException>(() => Cut(CopeLibrary.IDNotchSquareWebFrontTop_I, CopeSide.Top));
            Assert.Throws<ArgumentException>(() => Cut(CopeLibrary.IDNotchSquareWebFrontTop_U, CopeSide.Left));
        }

        [Fact]
        public void InnerPlateMatchNeedsTheCutThroughTheWeb()
        {
            // Matches checks the cut against the pattern's conditions; here the notch height must
            // reach through the web. The unknown-cut pattern does not match its own cut.
            CopeParameters cp = Cut(CopeLibrary.IDNotchSquareRatholeBotFlangeTop_Full_I, CopeSide.Left);
            Assert.True(cp.Pattern.Matches(cp));      // default height reaches past the web
            cp.Variables["b"].Value = 60;             // 150 - 60 = 90 stays above the web face at 79
            Assert.False(cp.Pattern.Matches(cp));
            CopeParameters unknown = Cut(CopeLibrary.IDUnknownCut, CopeSide.Left);
            Assert.False(unknown.Pattern.Matches(unknown));
        }

        [Fact]
        public void ExpressionParsing()
        {
            CopePattern pattern = CopeLibrary.Instance.GetPattern(CopeLibrary.IDNotchSquareRatholeWebFrontTop_I);
            // An expression is an optional sign, a two-letter lower-case face code, an edge
            // number, a '.' and a component name; BEVELANGLEA resolves to BevelAngleA, and the
            // later camel-case names work too.
            var component = new CopeEdgeComponent("a", "-wf12.BEVELANGLEA", pattern);
            Assert.Equal(FaceType.WebFront, component.FaceType);
            Assert.Equal(CopeEdgeComponent.Component.BevelAngleA, component.ComponentType);
            // A face and edge with no '.' part still parse, with Unknown as the component.
            Assert.Equal(CopeEdgeComponent.Component.Unknown, new CopeEdgeComponent("a", "+wr1", pattern).ComponentType);

            Assert.Throws<Exception>(() => new CopeEdgeComponent("a", "wf", pattern));             // too short
            Assert.Throws<Exception>(() => new CopeEdgeComponent("a", "wf.x", pattern));           // no edge number
            Assert.Throws<Exception>(() => new CopeEdgeComponent("a", "wf1.xy", pattern));         // no such code
            Assert.Throws<Exception>(() => new CopeEdgeComponent("a", "wf1x", pattern));           // no '.'
            Assert.Throws<Exception>(() => new CopeEdgeComponent("a", "bf1.x", pattern));          // face not in the pattern
            Assert.Throws<KeyNotFoundException>(() => new CopeEdgeComponent("a", "WF1.x", pattern)); // face codes are lower case
        }

        [Fact]
        public void LineArcAndBevelComponentsGetAndSet()
        {
            CopeParameters cp = Cut(CopeLibrary.IDNotchSquareRatholeWebFrontTop_I, CopeSide.Left);
            // Edge 0 of the left web front top profile is a line, and its stored vector is checked
            // after each set.
            var line = cp.GetProfileParametersFor(FaceType.WebFront, CopeSide.Left, CopeSpan.Top).EdgeParameters[0] as LineEdgeParameters;
            // The leading '-' negates on the way in and out: setting 70 stores -70, and reading
            // gives 70 back.
            CopeEdgeComponent y = Component(cp, "-wf0.y");
            y.SetComponentValue(70);
            Assert.Equal(-70, line.VectorY);
            double value;
            y.GetComponentValue(out value);
            Assert.Equal(70, value);

            // With no sign the angle is set directly: y stays -70, and -70 × tan 45° gives x =
            // -70.
            CopeEdgeComponent angle = Component(cp, "wf0.angle");
            angle.SetComponentValue(45);                    // keeps y, x = y tan(angle)
            Assert.Equal(-70, line.VectorX, 6);
            angle.GetComponentValue(out value);
            Assert.Equal(45, value, 6);

            // Edge 1 is an arc; radius and start angle go straight to its parameters and read back
            // unchanged.
            CopeEdgeComponent radius = Component(cp, "wf1.radius");
            radius.SetComponentValue(14);
            Assert.Equal(14, ((ArcEdgeParameters)cp.GetProfileParametersFor(FaceType.WebFront, CopeSide.Left, CopeSpan.Top).EdgeParameters[1]).Radius);
            CopeEdgeComponent start = Component(cp, "wf1.arcAngleS");
            start.SetComponentValue(30);
            start.GetComponentValue(out value);
            Assert.Equal(30, value);

            // A names the first bevel and B the second; the '-' makes the second bevel's stored
            // depth -6.
            CopeEdgeComponent bevel = Component(cp, "-wf2.bevelDepthB");
            bevel.SetComponentValue(6);
            Assert.Equal(-6, cp.GetProfileParametersFor(FaceType.WebFront, CopeSide.Left, CopeSpan.Top).EdgeParameters[2].SecondBevel.Depth);
            Component(cp, "wf2.bevelAngleA").SetComponentValue(30);
            Assert.Equal(30, cp.GetProfileParametersFor(FaceType.WebFront, CopeSide.Left, CopeSpan.Top).EdgeParameters[2].FirstBevel.AngleDegrees);

            Assert.Throws<Exception>(() => Component(cp, "wf0.radius").SetComponentValue(1));   // a line has no radius
            Assert.Throws<Exception>(() => Component(cp, "wf1.x").GetComponentValue(out value)); // an arc has no vector
            Assert.Throws<Exception>(() => Component(cp, "wf9.x"));                               // no such edge
        }

        [Fact]
        public void RightSideMirrorsXAndMapsOntoTheOppositeFace()
        {
            // On the right side x is mirrored, so the '-' in the expression and the mirroring
            // cancel: setting 150 stores +150.
            CopeParameters cp = Cut(CopeLibrary.IDNotchSquareRatholeWebFrontTop_I, CopeSide.Right);
            CopeEdgeComponent width = Component(cp, "-wf2.x");
            width.SetComponentValue(150);
            var line = (LineEdgeParameters)cp.GetProfileParametersFor(FaceType.WebFront, CopeSide.Right, CopeSpan.Top).EdgeParameters[2];
            Assert.Equal(150, line.VectorX);                 // stored mirrored: runs towards the right end
            double value;
            width.GetComponentValue(out value);
            Assert.Equal(150, value);
            // The right-hand outline ends at the beam's far end, 3000, and the associated edge
            // starts 150 back, at 2850.
            Assert.Equal(new Vector2(3000, 250), cp.Cope.EdgesForFace(FaceType.WebFront, CopeSide.Right)[2].End);
            Assert.Equal(new Vector2(2850, 250), width.FindAssociatedEdge(false).Start);

            // a top-span edge on the web front sits at the end of the web rear's outline
            var rear = cp.Cope.EdgesForFace(FaceType.WebRear, CopeSide.Right);
            Assert.Equal(rear[3].ToString(), width.FindAssociatedEdge(true).ToString());
        }

        [Fact]
        public void MidPlacementMovesTheNotchAlongTheEdge()
        {
            Cope cope = Beam();
            // Two mid notches share the bottom flange's outline, and their edges are ordered by
            // position along the piece.
            CopeParameters first = Cut(CopeLibrary.IDMidNotchRatholeBotFlangeBot_I, CopeSide.Bot, cope);
            CopeParameters second = Cut(CopeLibrary.IDMidNotchRatholeBotFlangeBot_I, CopeSide.Bot, cope);
            // midOrigin sets the notch's position along the edge directly, so 400 becomes
            // MidOrigin.X.
            Component(first, "bf0.midOrigin").SetComponentValue(400);
            second.Variables["a"].Value = 2000;
            Assert.Equal(400, first.MidOrigin.X);
            first.SetMidPlacement(500, false);                // from the end
            // Measured from the end of the 3000 long beam, 500 gives a = 3000 - 500 = 2500.
            Assert.Equal(2500, first.Variables["a"].Value);

            int start;
            // second, at 2000, now lies before first, at 2500, along the flange, so its edges come
            // first.
            Assert.True(second.GetStartingEdgeIndexForMidCope(FaceType.BotFlange, out start));
            Assert.Equal(1, start);                          // after the filler from the piece's start
            Assert.True(first.GetStartingEdgeIndexForMidCope(FaceType.BotFlange, out start));
            Assert.Equal(7, start);                          // filler, 5 edges of the other, filler
            var edges = cope.EdgesForFace(FaceType.BotFlange, CopeSide.Bot);
            Assert.Equal(new Vector2(2500, 0), edges[7].Start);
            Assert.Equal(new Vector2(3000, 0), edges.Last().End);
            // Edge 1 of first lands at outline index 7 + 1 = 8.
            Assert.Equal(edges[8].ToString(), Component(first, "bf1.radius").FindAssociatedEdge(false).ToString());
            // A pattern that is not a mid notch reports no starting index.
            Assert.False(Cut(CopeLibrary.IDNotchSquareWebFrontTop_I, CopeSide.Left).GetStartingEdgeIndexForMidCope(FaceType.WebFront, out start));
        }

        [Fact]
        public void CommentLineFormatAndErrors()
        {
            // Values are written in their shortest form (10 and 2.5), and ToCommentString leaves
            // off the "** " marker.
            var vars = new List<Tuple<string, double>> { Tuple.Create("a", 10.0), Tuple.Create("r", 2.5) };
            var line = new CopeCommentLine(CopeSide.Right, CopeLibrary.IDNotchCentreRathole_TF_Partial_I, vars);
            Assert.True(line.Valid);
            string text = line.ToCommentString();
            Assert.Equal("Right|NotchSquareRatholeCentreTopFlange_Partial_I|a=10|r=2.5|", text);

            Assert.False(new CopeCommentLine(text).Valid);                                   // without the marker the side is cut
            // Each of these lines fails one check: the Middle side with the test ID, an unknown
            // pattern, a variable q, a value that is not a number, a line too short to hold a
            // side, and an Unknown side.
            Assert.False(new CopeCommentLine("** Middle|" + CopeLibrary.IDTest + "|").Valid);
            Assert.False(new CopeCommentLine("** Left|NoSuchPattern|a=1|").Valid);
            Assert.False(new CopeCommentLine("** Left|" + CopeLibrary.IDNotchSquareWebFrontTop_I + "|q=1|").Valid);
            Assert.False(new CopeCommentLine("** Left|" + CopeLibrary.IDNotchSquareWebFrontTop_I + "|a=x|").Valid);
            Assert.False(new CopeCommentLine("** L").Valid);
            Assert.False(new CopeCommentLine(CopeSide.Unknown, CopeLibrary.IDNotchSquareWebFrontTop_I, vars).Valid);
            Assert.True(new CopeCommentLine("** Left|" + CopeLibrary.IDNotchSquareWebFrontTop_I + "|a=1=2|junk|").Valid); // skipped segments

            // A block needs the begin marker; a cut line on its own does not make it valid.
            Assert.False(new CopeCommentBlock(new List<string> { "** Left|" + CopeLibrary.IDNotchSquareWebFrontTop_I + "|" }).Valid);
            // Only the lines between the begin and end markers are parsed: two cut lines, one bad,
            // so the block is invalid, and the bad line after the end marker is left out.
            var broken = new CopeCommentBlock(new List<string> { "** BRIVORIX_BEGIN_CUTS", "** Left|" + CopeLibrary.IDNotchSquareWebFrontTop_I + "|", "** Left|Nope|", "** BRIVORIX_END_CUTS", "** Left|Nope|" });
            Assert.False(broken.Valid);
            Assert.Equal(2, broken.ParsedCommentLines.Count);
            Assert.Equal(4, broken.CommentLineStrings.Count); // the invalid line is written back, not a crash
            // Adding copes from an invalid block throws FormatException.
            Assert.Throws<FormatException>(() => Beam().AddCopes(broken));
            // The block is valid without an end marker, yet AddCopes still throws FormatException
            // for n=3 on this pattern.
            var noVariable = new CopeCommentBlock(new List<string> { "** BRIVORIX_BEGIN_CUTS", "** Left|" + CopeLibrary.IDNotchSquareWebFrontTop_I + "|n=3|" });
            Assert.True(noVariable.Valid);
            Assert.Throws<FormatException>(() => Beam().AddCopes(noVariable));
        }
    }
}
