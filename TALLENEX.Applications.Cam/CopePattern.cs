using System;
using System.Collections.Generic;
using System.Linq;
using TALLENEX.Shared.Geometry;

namespace TALLENEX.Applications.Cam
{
    /// <summary>Where on a piece a cope sits: at an end (Left, Right) or along an edge (Top, Bot).</summary>
    public enum CopeSide
    {
        Unknown,
        Left,
        Right,
        Top,
        Bot
    }

    /// <summary>The part of a face's end or edge a profile covers.</summary>
    public enum CopeSpan
    {
        Unknown,
        Full,
        Top,
        Bot,
        Mid
    }

    /// <summary>The side slot of a delegate match; Left is 0, so a boxed 0 reads as Left.</summary>
    public enum Side
    {
        Left = 0,
        Right = 1
    }

    /// <summary>An extra test a cope must pass to be taken as the pattern; args are the values given with it.</summary>
    public delegate bool DelegateCopeMatch(CopeParameters copeParameters, List<ValueType> args);

    /// <summary>
    /// One edge of a profile path: a line along an axis direction, or a quarter arc. Paths run in face
    /// coordinates of a left-side cope: x into the piece from its end, y up the face.
    /// </summary>
    public class EdgePattern
    {
        private readonly bool mIsArc;
        private readonly Vector2 mDirection;
        private readonly double mStartAngle;
        private readonly double mEndAngle;
        private readonly bool mClockwise;

        /// <summary>A line along the unit direction.</summary>
        public EdgePattern(Vector2 direction)
        {
            mDirection = direction;
        }

        /// <summary>A quarter arc from startAngle to endAngle (degrees, seen from its centre).</summary>
        public EdgePattern(double startAngle, double endAngle, bool clockwise)
        {
            mIsArc = true;
            mStartAngle = startAngle;
            mEndAngle = endAngle;
            mClockwise = clockwise;
        }

        public bool IsArc { get { return mIsArc; } }
        public bool Optional { get; private set; }
        public Vector2 Direction { get { return mDirection; } }

        /// <summary>A copy marked optional: its size may be zero.</summary>
        public EdgePattern CloneAndSetOptional()
        {
            EdgePattern clone = (EdgePattern)MemberwiseClone();
            clone.Optional = true;
            return clone;
        }

        /// <summary>The edge's parameters at the given length or radius; mirrored for a right-side cope.</summary>
        public EdgeParameters CreateParameters(double size, bool mirrored)
        {
            if (mIsArc)
            {
                return new ArcEdgeParameters(this, size, mirrored ? 180.0 - mStartAngle : mStartAngle,
                    mirrored ? 180.0 - mEndAngle : mEndAngle, mirrored ? !mClockwise : mClockwise);
            }
            Vector2 v = mDirection * size;
            return new LineEdgeParameters(this, new Vector2(mirrored ? -v.X : v.X, v.Y));
        }
    }

    /// <summary>The edge path a pattern cuts on one face, over a span of that face's end or edge.</summary>
    public class ProfilePattern
    {
        public ProfilePattern(FaceType face, CopeSpan span, bool cutThrough, List<EdgePattern> edges)
        {
            Face = face;
            Span = span;
            CutThrough = cutThrough;
            Edges = edges;
        }

        public ProfilePattern(FaceType face, CopeSpan span, bool cutThrough, EdgePattern edge)
            : this(face, span, cutThrough, new List<EdgePattern> { edge })
        {
        }

        public FaceType Face { get; private set; }
        public CopeSpan Span { get; private set; }
        /// <summary>The cut goes through the whole plate of the face.</summary>
        public bool CutThrough { get; private set; }
        public List<EdgePattern> Edges { get; private set; }
    }

    /// <summary>
    /// A cope of the catalogue: its profile per face, the named variables bound to edge components
    /// ("a=-wf2.x"), their default values and the extra match tests.
    /// </summary>
    public class CopePattern
    {
        [Flags]
        public enum Flags
        {
            None = 0x0,
            ReadOnly = 0x1
        }

        private readonly Dictionary<FaceType, ProfilePattern> mProfilePatterns = new Dictionary<FaceType, ProfilePattern>();
        private readonly List<Tuple<string, string>> mEdgeComponents = new List<Tuple<string, string>>();
        private readonly Dictionary<string, Tuple<double, double>> mDefaults = new Dictionary<string, Tuple<double, double>>();
        private readonly List<Tuple<DelegateCopeMatch, List<ValueType>>> mDelegateMatches = new List<Tuple<DelegateCopeMatch, List<ValueType>>>();

        public CopePattern(string id, string name, List<ShapeType> profiles, List<CopeSide> sides, List<FaceType> copingAxis, Flags flags)
        {
            ID = id;
            Name = name;
            Profiles = profiles;
            Sides = sides;
            CopingAxis = copingAxis;
            PatternFlags = flags;
        }

        public CopePattern(string id, string name, List<ShapeType> profiles, List<CopeSide> sides, FaceType copingAxis, Flags flags)
            : this(id, name, profiles, sides, new List<FaceType> { copingAxis }, flags)
        {
        }

        public CopePattern(string id, string name, List<ShapeType> profiles, CopeSide side, List<FaceType> copingAxis)
            : this(id, name, profiles, new List<CopeSide> { side }, copingAxis, Flags.None)
        {
        }

        public CopePattern(string id, string name, List<ShapeType> profiles, CopeSide side, FaceType copingAxis)
            : this(id, name, profiles, new List<CopeSide> { side }, new List<FaceType> { copingAxis }, Flags.None)
        {
        }

        public string ID { get; private set; }
        public string Name { get; private set; }
        public List<ShapeType> Profiles { get; private set; }
        public List<CopeSide> Sides { get; private set; }
        public List<FaceType> CopingAxis { get; private set; }
        public Flags PatternFlags { get; private set; }
        public Dictionary<FaceType, ProfilePattern> ProfilePatterns { get { return mProfilePatterns; } }
        /// <summary>The (name, expression) pairs; a name given twice binds one variable to both edges.</summary>
        public List<Tuple<string, string>> EdgeComponents { get { return mEdgeComponents; } }

        public bool HasFlag(Flags flag)
        {
            return (PatternFlags & flag) == flag;
        }

        public void AddProfilePattern(ProfilePattern profilePattern)
        {
            mProfilePatterns[profilePattern.Face] = profilePattern;
        }

        /// <summary>Adds "name=expression" entries; each expression is parsed here, so a bad one throws.</summary>
        public void AddEdgeComponents(string[] components)
        {
            foreach (string component in components)
            {
                int pos = component.IndexOf('=');
                string name = component.Substring(0, pos);
                string expression = component.Substring(pos + 1);
                new CopeEdgeComponent(name, expression, this);
                mEdgeComponents.Add(new Tuple<string, string>(name, expression));
            }
        }

        public void AddDelegateMatch(DelegateCopeMatch match, List<ValueType> args)
        {
            mDelegateMatches.Add(new Tuple<DelegateCopeMatch, List<ValueType>>(match, args));
        }

        /// <summary>The variable's value on a new cope: value + fraction * the face height (the piece length for a mid origin).</summary>
        public void SetDefault(string name, double value, double fraction)
        {
            mDefaults[name] = new Tuple<double, double>(value, fraction);
        }

        public Dictionary<string, Tuple<double, double>> Defaults { get { return mDefaults; } }

        /// <summary>True when every delegate match passes for the cope.</summary>
        public bool Matches(CopeParameters copeParameters)
        {
            return mDelegateMatches.All(m => m.Item1(copeParameters, m.Item2));
        }
    }
}
