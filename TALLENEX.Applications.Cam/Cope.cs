using System;
using System.Collections.Generic;
using System.Linq;
using TALLENEX.Shared.Geometry;
using TALLENEX.Shared.StruCad;

namespace TALLENEX.Applications.Cam
{
    /// <summary>
    /// The copes of a piece, per side. Each face's outline at a side is built from the profiles of the
    /// copes there: at an end (Left, Right) from the top of the face to its bottom, along an edge (Top,
    /// Bot) from the piece's start to its end. Right-side edges are stored mirrored in x.
    /// </summary>
    public class Cope
    {
        public static readonly List<FaceType> AllFaces = new List<FaceType> { FaceType.WebFront, FaceType.WebRear, FaceType.TopFlange, FaceType.BotFlange };
        public static readonly List<CopeSide> LeftRightSides = new List<CopeSide> { CopeSide.Left, CopeSide.Right };

        private const double Tolerance = 1e-6;
        private readonly PieceView mPiece;
        private readonly double mLength;
        private readonly Dictionary<CopeSide, CopeSideParameters> mSides = new Dictionary<CopeSide, CopeSideParameters>();

        public Cope(PieceView piece, double length)
        {
            mPiece = piece;
            mLength = length;
            foreach (CopeSide side in new[] { CopeSide.Left, CopeSide.Right, CopeSide.Top, CopeSide.Bot })
                mSides[side] = new CopeSideParameters();
        }

        public PieceView Piece { get { return mPiece; } }
        public double Length { get { return mLength; } }

        /// <summary>The height of a face: the section depth for web faces, its width for flanges.</summary>
        public double FaceHeight(FaceType face)
        {
            Section section = mPiece.OriginalPiece.Section;
            return (face == FaceType.WebFront || face == FaceType.WebRear) ? section.Depth : section.Width;
        }

        public CopeSideParameters GetSideParameters(CopeSide side)
        {
            return mSides[side];
        }

        /// <summary>Cuts the pattern on a side; the pattern must name the side and the piece's shape.</summary>
        public CopeParameters AddCope(CopePattern pattern, CopeSide side)
        {
            if (!pattern.Sides.Contains(side))
                throw new ArgumentException("pattern " + pattern.ID + " is not cut on side " + side);
            if (!pattern.Profiles.Contains(mPiece.ShapeType))
                throw new ArgumentException("pattern " + pattern.ID + " is not cut on a " + mPiece.ShapeType);
            var copeParameters = new CopeParameters(this, pattern, side);
            mSides[side].CopeParameters.Add(copeParameters);
            copeParameters.ApplyDefaults();
            return copeParameters;
        }

        /// <summary>Restores the copes of a comment block: each line's pattern on its side, with its variables.</summary>
        public List<CopeParameters> AddCopes(CopeCommentBlock block)
        {
            if (!block.Valid)
            {
                int bad = block.ParsedCommentLines.FindIndex(l => !l.Valid);
                throw new FormatException(bad < 0 ? "no cope block (" + "BRIVORIX_BEGIN_CUTS" + ")" : "cope line " + (bad + 1) + " is not valid");
            }
            var restored = new List<CopeParameters>();
            foreach (CopeCommentLine line in block.ParsedCommentLines)
            {
                CopeParameters copeParameters = AddCope(CopeLibrary.Instance.GetPattern(line.CopePatternID), line.CopeSide);
                foreach (var variable in line.CopeVariables)
                {
                    CopeVariable copeVariable;
                    if (!copeParameters.Variables.TryGetValue(variable.Item1, out copeVariable))
                        throw new FormatException("pattern " + line.CopePatternID + " has no variable " + variable.Item1);
                    copeVariable.Value = variable.Item2;
                }
                restored.Add(copeParameters);
            }
            return restored;
        }

        /// <summary>The outline of a face at a side, or null when no cope there cuts the face.</summary>
        public List<Geometry.Edge2D> EdgesForFace(FaceType face, CopeSide side)
        {
            int startIndex;
            return BuildEdges(face, side, null, out startIndex);
        }

        /// <summary>The edges of one cope's profile on a face, without the rest of the outline.</summary>
        public List<Geometry.Edge2D> ProfileEdges(CopeParameters copeParameters, FaceType face)
        {
            int startIndex;
            ProfileParameters pp;
            if (!copeParameters.Profiles.TryGetValue(face, out pp))
                return new List<Geometry.Edge2D>();
            return BuildEdges(face, copeParameters.CopeSide, copeParameters, out startIndex).GetRange(startIndex, pp.EdgeParameters.Count);
        }

        // Builds the outline; startIndex is where the profile of 'find' begins in it.
        internal List<Geometry.Edge2D> BuildEdges(FaceType face, CopeSide side, CopeParameters find, out int startIndex)
        {
            startIndex = -1;
            var profiles = new List<Tuple<CopeParameters, ProfileParameters>>();
            foreach (CopeParameters cp in mSides[side].CopeParameters)
            {
                ProfileParameters pp;
                if (cp.Profiles.TryGetValue(face, out pp))
                    profiles.Add(new Tuple<CopeParameters, ProfileParameters>(cp, pp));
            }
            if (profiles.Count == 0)
                return null;

            var edges = new List<Geometry.Edge2D>();
            double height = FaceHeight(face);
            Vector2? current = null;
            if (LeftRightSides.Contains(side))
            {
                double xEnd = (side == CopeSide.Right) ? mLength : 0;
                // top and full spans first, bottom spans last
                foreach (var item in profiles.Where(p => p.Item2.Span != CopeSpan.Bot).Concat(profiles.Where(p => p.Item2.Span == CopeSpan.Bot)))
                {
                    ProfileParameters pp = item.Item2;
                    Vector2 sum = pp.Sum();
                    Vector2 start;
                    if (pp.Span == CopeSpan.Top)
                        start = new Vector2(xEnd - sum.X, height);
                    else if (pp.Span == CopeSpan.Bot)
                        start = new Vector2(xEnd, -sum.Y);
                    else
                        start = current ?? new Vector2(xEnd + (side == CopeSide.Right ? -1 : 1) * item.Item1.AxisDepth(), height);
                    current = Append(edges, current, start, item.Item1 == find, ref startIndex, pp);
                }
                Append(edges, current, new Vector2(xEnd, 0), false, ref startIndex, null);
            }
            else
            {
                foreach (var item in profiles.OrderBy(p => p.Item1.MidOrigin.X))
                {
                    ProfileParameters pp = item.Item2;
                    bool fromTop = pp.EdgeParameters.Count > 0 && pp.EdgeParameters[0].Delta(Vector2.Zero).Y < 0;
                    Vector2 start = new Vector2(item.Item1.MidOrigin.X, fromTop ? height : 0);
                    if (current == null)
                        current = new Vector2(0, start.Y);
                    current = Append(edges, current, start, item.Item1 == find, ref startIndex, pp);
                }
                Append(edges, current, new Vector2(mLength, current.Value.Y), false, ref startIndex, null);
            }
            return edges;
        }

        // Adds a filler line from current to start where they differ, then the profile's edges.
        private static Vector2 Append(List<Geometry.Edge2D> edges, Vector2? current, Vector2 start, bool found, ref int startIndex, ProfileParameters pp)
        {
            if (current != null && (start - current.Value).Length() > Tolerance)
                edges.Add(new Geometry.Edge2D(current.Value, start));
            if (found)
                startIndex = edges.Count;
            Vector2 point = start;
            if (pp != null)
            {
                foreach (EdgeParameters edge in pp.EdgeParameters)
                {
                    Geometry.Edge2D edge2D = edge.ToEdge2D(point);
                    edges.Add(edge2D);
                    point = edge2D.End;
                }
            }
            return point;
        }
    }

    /// <summary>The copes cut on one side of a piece.</summary>
    public class CopeSideParameters
    {
        private readonly List<CopeParameters> mCopeParameters = new List<CopeParameters>();

        public List<CopeParameters> CopeParameters { get { return mCopeParameters; } }
    }

    /// <summary>One pattern cut on one side: its profiles' edges and the variables bound to them.</summary>
    public class CopeParameters
    {
        private readonly Dictionary<FaceType, ProfileParameters> mProfiles = new Dictionary<FaceType, ProfileParameters>();
        private readonly Dictionary<string, CopeVariable> mVariables = new Dictionary<string, CopeVariable>();
        private double mMidX;

        public CopeParameters(Cope cope, CopePattern pattern, CopeSide side)
        {
            Cope = cope;
            Pattern = pattern;
            CopeSide = side;
            bool mirrored = side == CopeSide.Right;
            foreach (ProfilePattern profilePattern in pattern.ProfilePatterns.Values)
            {
                double height = cope.FaceHeight(profilePattern.Face);
                int verticals = profilePattern.Edges.Count(e => !e.IsArc && e.Direction.X == 0);
                var edges = new List<EdgeParameters>();
                foreach (EdgePattern edgePattern in profilePattern.Edges)
                {
                    double size = edgePattern.IsArc ? CopeLibrary.DefaultNotchRadius
                        : edgePattern.Direction.X != 0 ? CopeLibrary.DefaultNotchWidth
                        : profilePattern.Span == CopeSpan.Full ? height / verticals : CopeLibrary.DefaultNotchHeight;
                    edges.Add(edgePattern.CreateParameters(size, mirrored));
                }
                mProfiles[profilePattern.Face] = new ProfileParameters(profilePattern.Span, edges);
            }
            foreach (var component in pattern.EdgeComponents)
            {
                CopeVariable variable;
                if (!mVariables.TryGetValue(component.Item1, out variable))
                    mVariables[component.Item1] = variable = new CopeVariable(component.Item1);
                var edgeComponent = new CopeEdgeComponent(component.Item1, component.Item2, pattern);
                edgeComponent.MapToCope(this);
                variable.Components.Add(edgeComponent);
            }
        }

        public Cope Cope { get; private set; }
        public CopePattern Pattern { get; private set; }
        public CopeSide CopeSide { get; private set; }
        public Dictionary<string, CopeVariable> Variables { get { return mVariables; } }
        internal Dictionary<FaceType, ProfileParameters> Profiles { get { return mProfiles; } }

        /// <summary>Where a mid cope starts along the piece (X).</summary>
        public Vector2 MidOrigin { get { return new Vector2(mMidX, 0); } }

        public ProfileParameters GetProfileParametersFor(FaceType face, CopeSide side, CopeSpan span)
        {
            ProfileParameters pp;
            if (side == CopeSide && mProfiles.TryGetValue(face, out pp) && pp.Span == span)
                return pp;
            return null;
        }

        // How far the cuts on the pattern's coping axis faces reach from the end: a full-span cut on
        // another face is made there, so that face's material over the notch is removed.
        internal double AxisDepth()
        {
            double depth = 0;
            foreach (FaceType face in Pattern.CopingAxis.Where(mProfiles.ContainsKey))
            {
                Vector2 point = Vector2.Zero;
                foreach (EdgeParameters edge in mProfiles[face].EdgeParameters)
                {
                    point = point + edge.Delta(point);
                    depth = Math.Max(depth, Math.Abs(point.X));
                }
            }
            return depth;
        }

        /// <summary>Places a mid cope: at value from the piece's start, or from its end.</summary>
        public void SetMidPlacement(double value, bool fromStart)
        {
            mMidX = fromStart ? value : Cope.Length - value;
        }

        /// <summary>Where this mid cope's profile begins in the face's outline along its edge.</summary>
        public bool GetStartingEdgeIndexForMidCope(FaceType face, out int startIndex)
        {
            startIndex = -1;
            if (Cope.LeftRightSides.Contains(CopeSide))
                return false;
            Cope.BuildEdges(face, CopeSide, this, out startIndex);
            return startIndex >= 0;
        }

        /// <summary>
        /// A cut-through profile shows on the opposite face (web front and rear, top and bottom flange)
        /// flipped top for bottom: copies the face's edge sizes onto its pair there.
        /// </summary>
        internal void UpdateOppositeFace(FaceType face)
        {
            FaceType opposite = face == FaceType.WebFront ? FaceType.WebRear : face == FaceType.WebRear ? FaceType.WebFront
                : face == FaceType.BotFlange ? FaceType.TopFlange : FaceType.BotFlange;
            ProfilePattern own, other;
            if (!Pattern.ProfilePatterns.TryGetValue(face, out own) || !Pattern.ProfilePatterns.TryGetValue(opposite, out other)
                || !own.CutThrough || !other.CutThrough || mProfiles[face].EdgeParameters.Count != mProfiles[opposite].EdgeParameters.Count)
                return;
            // at an end both outlines run top to bottom, so the pair runs in reverse; along an edge both run start to end
            bool atEnd = Cope.LeftRightSides.Contains(CopeSide);
            List<EdgeParameters> from = mProfiles[face].EdgeParameters, to = mProfiles[opposite].EdgeParameters;
            for (int i = 0; i < from.Count; i++)
            {
                EdgeParameters source = from[atEnd ? from.Count - 1 - i : i];
                var line = source as LineEdgeParameters;
                var arc = source as ArcEdgeParameters;
                if (line != null && to[i] is LineEdgeParameters)
                    ((LineEdgeParameters)to[i]).Vector = atEnd ? new Vector2(-line.VectorX, line.VectorY) : new Vector2(line.VectorX, -line.VectorY);
                else if (arc != null && to[i] is ArcEdgeParameters)
                    ((ArcEdgeParameters)to[i]).Radius = arc.Radius;
            }
        }

        // Sets each variable to its pattern default.
        internal void ApplyDefaults()
        {
            foreach (var pair in Pattern.Defaults)
            {
                CopeVariable variable;
                if (!mVariables.TryGetValue(pair.Key, out variable))
                    continue;
                CopeEdgeComponent component = variable.Components[0];
                double whole = component.ComponentType == CopeEdgeComponent.Component.MidOrigin ? Cope.Length : Cope.FaceHeight(component.FaceType);
                variable.Value = pair.Value.Item1 + pair.Value.Item2 * whole;
            }
        }
    }

    /// <summary>The edges a cope cuts on one face.</summary>
    public class ProfileParameters
    {
        public ProfileParameters(CopeSpan span, List<EdgeParameters> edgeParameters)
        {
            Span = span;
            EdgeParameters = edgeParameters;
        }

        public CopeSpan Span { get; private set; }
        public List<EdgeParameters> EdgeParameters { get; private set; }

        // The move from the profile's first point to its last.
        internal Vector2 Sum()
        {
            Vector2 sum = Vector2.Zero;
            foreach (EdgeParameters edge in EdgeParameters)
                sum = sum + edge.Delta(sum);
            return sum;
        }
    }

    /// <summary>A bevel on a cut edge.</summary>
    public class BevelParameters
    {
        public double AngleDegrees { get; set; }
        public double Depth { get; set; }
    }

    /// <summary>The sizes of one cut edge, and the bevels on its two sides.</summary>
    public abstract class EdgeParameters
    {
        protected EdgeParameters(EdgePattern pattern)
        {
            Pattern = pattern;
            FirstBevel = new BevelParameters();
            SecondBevel = new BevelParameters();
        }

        public EdgePattern Pattern { get; private set; }
        public BevelParameters FirstBevel { get; private set; }
        public BevelParameters SecondBevel { get; private set; }

        public abstract Geometry.Edge2D ToEdge2D(Vector2 start);

        /// <summary>The move from the edge's start to its end.</summary>
        public Vector2 Delta(Vector2 start)
        {
            Geometry.Edge2D edge = ToEdge2D(start);
            return edge.End - edge.Start;
        }
    }

    /// <summary>A straight edge: the vector from its start to its end.</summary>
    public class LineEdgeParameters : EdgeParameters
    {
        public LineEdgeParameters(EdgePattern pattern, Vector2 vector)
            : base(pattern)
        {
            Vector = vector;
        }

        public Vector2 Vector { get; set; }
        public double VectorX { get { return Vector.X; } set { Vector = new Vector2(value, Vector.Y); } }
        public double VectorY { get { return Vector.Y; } set { Vector = new Vector2(Vector.X, value); } }

        /// <summary>The angle of the line from the y axis, in degrees: X = Y * tan(angle).</summary>
        public double AngleDegrees
        {
            get { return VectorY == 0 ? Math.Sign(VectorX) * 90.0 : Math.Atan(VectorX / VectorY) * 180.0 / Math.PI; }
        }

        public override Geometry.Edge2D ToEdge2D(Vector2 start)
        {
            return new Geometry.Edge2D(start, start + Vector);
        }
    }

    /// <summary>An arc edge: its radius and its start and end angles (degrees) seen from its centre.</summary>
    public class ArcEdgeParameters : EdgeParameters
    {
        public ArcEdgeParameters(EdgePattern pattern, double radius, double startAngle, double endAngle, bool clockwise)
            : base(pattern)
        {
            Radius = radius;
            StartAngle = startAngle;
            EndAngle = endAngle;
            Clockwise = clockwise;
        }

        public double Radius { get; set; }
        public double StartAngle { get; set; }
        public double EndAngle { get; set; }
        public bool Clockwise { get; private set; }

        public override Geometry.Edge2D ToEdge2D(Vector2 start)
        {
            Vector2 centre = start - Radius * Direction(StartAngle);
            return new Geometry.Edge2D(start, centre + Radius * Direction(EndAngle), centre, Clockwise);
        }

        private static Vector2 Direction(double degrees)
        {
            double radians = degrees * Math.PI / 180.0;
            return new Vector2(Math.Cos(radians), Math.Sin(radians));
        }
    }

    /// <summary>A named value of a cope, read from and written to the edge components bound to it.</summary>
    public class CopeVariable
    {
        private readonly List<CopeEdgeComponent> mComponents = new List<CopeEdgeComponent>();

        public CopeVariable(string name)
        {
            Name = name;
        }

        public string Name { get; private set; }
        public List<CopeEdgeComponent> Components { get { return mComponents; } }

        /// <summary>Read from the first component; written to all.</summary>
        public double Value
        {
            get
            {
                double value;
                mComponents[0].GetComponentValue(out value);
                return value;
            }
            set
            {
                foreach (CopeEdgeComponent component in mComponents)
                {
                    component.SetComponentValue(value);
                    component.CopeParameters.UpdateOppositeFace(component.FaceType);
                }
            }
        }
    }
}
