/*
 * Builds and holds the catalogue of cope patterns. The private constructor first fills the fields
 * with shared pieces: edge shapes, profile paths, shape, side and face lists, and variable
 * bindings of the form "name=expression". It then runs the Build_* methods, which assemble a
 * pattern in mBuildCopePattern and hand it to an Add*Notch helper. The helper sets default values
 * for the pattern's variables and passes it to AddPattern, which records it in a list that keeps
 * registration order and in a dictionary keyed by ID. GetPattern and IsValidCopePatternID read
 * that dictionary, and the two DelegateMatch methods test a cope's profile edges against a face.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using TALLENEX.Shared.Geometry;

namespace TALLENEX.Applications.Cam
{
    /// <summary>
    /// The catalogue's frame: the constructor that builds every pattern, the fields the Build_*
    /// methods fill, the pattern IDs, the checks the comment lines use and the Add*Notch helpers.
    /// </summary>
    public partial class CopeLibrary
    {
        #region IDs
        // Each ID's text is its property name without "ID"; the text goes into files.
        public static string IDNotchSquareBotFlangeBot_Full_I { get { return "NotchSquareBotFlangeBot_Full_I"; } }
        /// <summary>
        /// Lookups through GetPattern and IsValidCopePatternID use the dictionary's default string
        /// comparer, which is ordinal and case-sensitive, so an ID read back from a file must match
        /// these spellings exactly.
        /// </summary>
        public static string IDNotchSquareBotFlangeBot_Full_T { get { return "NotchSquareBotFlangeBot_Full_T"; } }
        public static string IDNotchSquareBotFlangeBot_Partial_I { get { return "NotchSquareBotFlangeBot_Partial_I"; } }
        public static string IDNotchSquareBotFlangeBot_Partial_T { get { return "NotchSquareBotFlangeBot_Partial_T"; } }
        public static string IDNotchSquareBotFlangeOnlyBot_I { get { return "NotchSquareBotFlangeOnlyBot_I"; } }
        public static string IDNotchSquareBotFlangeOnlyBot_T { get { return "NotchSquareBotFlangeOnlyBot_T"; } }
        public static string IDNotchSquareBotFlangeOnlyBot_U { get { return "NotchSquareBotFlangeOnlyBot_U"; } }
        public static string IDNotchSquareBotFlangeOnlyTop_I { get { return "NotchSquareBotFlangeOnlyTop_I"; } }
        public static string IDNotchSquareBotFlangeOnlyTop_T { get { return "NotchSquareBotFlangeOnlyTop_T"; } }
        public static string IDNotchSquareBotFlangeTop_Full_I { get { return "NotchSquareBotFlangeTop_Full_I"; } }
        public static string IDNotchSquareBotFlangeTop_Full_T { get { return "NotchSquareBotFlangeTop_Full_T"; } }
        public static string IDNotchSquareBotFlangeTop_Partial_I { get { return "NotchSquareBotFlangeTop_Partial_I"; } }
        public static string IDNotchSquareBotFlangeTop_Partial_L { get { return "NotchSquareBotFlangeTop_Partial_L"; } }
        public static string IDNotchSquareBotFlangeTop_Partial_T { get { return "NotchSquareBotFlangeTop_Partial_T"; } }
        public static string IDNotchSquareBotFlangeTop_Partial_U { get { return "NotchSquareBotFlangeTop_Partial_U"; } }
        public static string IDNotchSquareRatholeBotFlangeBot_Full_I { get { return "NotchSquareRatholeBotFlangeBot_Full_I"; } }
        public static string IDNotchSquareRatholeBotFlangeBot_Full_M { get { return "NotchSquareRatholeBotFlangeBot_Full_M"; } }
        public static string IDNotchSquareRatholeBotFlangeBot_Full_T { get { return "NotchSquareRatholeBotFlangeBot_Full_T"; } }
        public static string IDNotchSquareRatholeBotFlangeBot_Partial_I { get { return "NotchSquareRatholeBotFlangeBot_Partial_I"; } }
        public static string IDNotchSquareRatholeBotFlangeBot_Partial_M { get { return "NotchSquareRatholeBotFlangeBot_Partial_M"; } }
        public static string IDNotchSquareRatholeBotFlangeBot_Partial_T { get { return "NotchSquareRatholeBotFlangeBot_Partial_T"; } }
        public static string IDNotchSquareRatholeBotFlangeOnlyBot_I { get { return "NotchSquareRatholeBotFlangeOnlyBot_I"; } }
        public static string IDNotchSquareRatholeBotFlangeOnlyBot_T { get { return "NotchSquareRatholeBotFlangeOnlyBot_T"; } }
        public static string IDNotchSquareRatholeBotFlangeOnlyBot_U { get { return "NotchSquareRatholeBotFlangeOnlyBot_U"; } }
        public static string IDNotchSquareRatholeBotFlangeOnlyTop_I { get { return "NotchSquareRatholeBotFlangeOnlyTop_I"; } }
        public static string IDNotchSquareRatholeBotFlangeOnlyTop_T { get { return "NotchSquareRatholeBotFlangeOnlyTop_T"; } }
        public static string IDNotchSquareRatholeBotFlangeTop_Full_I { get { return "NotchSquareRatholeBotFlangeTop_Full_I"; } }
        public static string IDNotchSquareRatholeBotFlangeTop_Full_M { get { return "NotchSquareRatholeBotFlangeTop_Full_M"; } }
        public static string IDNotchSquareRatholeBotFlangeTop_Full_T { get { return "NotchSquareRatholeBotFlangeTop_Full_T"; } }
        public static string IDNotchSquareRatholeBotFlangeTop_Full_UL { get { return "NotchSquareRatholeBotFlangeTop_Full_UL"; } }
        public static string IDNotchSquareRatholeBotFlangeTop_Partial_I { get { return "NotchSquareRatholeBotFlangeTop_Partial_I"; } }
        public static string IDNotchSquareRatholeBotFlangeTop_Partial_L { get { return "NotchSquareRatholeBotFlangeTop_Partial_L"; } }
        public static string IDNotchSquareRatholeBotFlangeTop_Partial_M { get { return "NotchSquareRatholeBotFlangeTop_Partial_M"; } }
        public static string IDNotchSquareRatholeBotFlangeTop_Partial_T { get { return "NotchSquareRatholeBotFlangeTop_Partial_T"; } }
        public static string IDNotchSquareRatholeBotFlangeTop_Partial_U { get { return "NotchSquareRatholeBotFlangeTop_Partial_U"; } }
        public static string IDNotchSquareRatholeTopFlangeBot_Partial_I { get { return "NotchSquareRatholeTopFlangeBot_Partial_I"; } }
        public static string IDNotchSquareRatholeTopFlangeBot_Partial_M { get { return "NotchSquareRatholeTopFlangeBot_Partial_M"; } }
        public static string IDNotchSquareRatholeTopFlangeBot_Partial_U { get { return "NotchSquareRatholeTopFlangeBot_Partial_U"; } }
        public static string IDNotchSquareRatholeTopFlangeOnlyBot_I { get { return "NotchSquareRatholeTopFlangeOnlyBot_I"; } }
        public static string IDNotchSquareRatholeTopFlangeOnlyTop_I { get { return "NotchSquareRatholeTopFlangeOnlyTop_I"; } }
        public static string IDNotchSquareRatholeTopFlangeOnlyTop_L { get { return "NotchSquareRatholeTopFlangeOnlyTop_L"; } }
        public static string IDNotchSquareRatholeTopFlangeOnlyTop_U { get { return "NotchSquareRatholeTopFlangeOnlyTop_U"; } }
        public static string IDNotchSquareRatholeTopFlangeTop_Partial_I { get { return "NotchSquareRatholeTopFlangeTop_Partial_I"; } }
        public static string IDNotchSquareRatholeTopFlangeTop_Partial_M { get { return "NotchSquareRatholeTopFlangeTop_Partial_M"; } }
        public static string IDNotchSquareRatholeWebFrontBot_B { get { return "NotchSquareRatholeWebFrontBot_B"; } }
        public static string IDNotchSquareRatholeWebFrontBot_Full_M { get { return "NotchSquareRatholeWebFrontBot_Full_M"; } }
        public static string IDNotchSquareRatholeWebFrontBot_I { get { return "NotchSquareRatholeWebFrontBot_I"; } }
        public static string IDNotchSquareRatholeWebFrontBot_L { get { return "NotchSquareRatholeWebFrontBot_L"; } }
        public static string IDNotchSquareRatholeWebFrontBot_T { get { return "NotchSquareRatholeWebFrontBot_T"; } }
        public static string IDNotchSquareRatholeWebFrontBot_U { get { return "NotchSquareRatholeWebFrontBot_U"; } }
        public static string IDNotchSquareRatholeWebFrontOnlyTop_L { get { return "NotchSquareRatholeWebFrontOnlyTop_L"; } }
        public static string IDNotchSquareRatholeWebFrontTop_B { get { return "NotchSquareRatholeWebFrontTop_B"; } }
        public static string IDNotchSquareRatholeWebFrontTop_Full_M { get { return "NotchSquareRatholeWebFrontTop_Full_M"; } }
        public static string IDNotchSquareRatholeWebFrontTop_I { get { return "NotchSquareRatholeWebFrontTop_I"; } }
        public static string IDNotchSquareRatholeWebFrontTop_T { get { return "NotchSquareRatholeWebFrontTop_T"; } }
        public static string IDNotchSquareRatholeWebFrontTop_U { get { return "NotchSquareRatholeWebFrontTop_U"; } }
        public static string IDNotchSquareTopFlangeBot_Partial_I { get { return "NotchSquareTopFlangeBot_Partial_I"; } }
        public static string IDNotchSquareTopFlangeBot_Partial_U { get { return "NotchSquareTopFlangeBot_Partial_U"; } }
        public static string IDNotchSquareTopFlangeOnlyBot_I { get { return "NotchSquareTopFlangeOnlyBot_I"; } }
        public static string IDNotchSquareTopFlangeOnlyTop_I { get { return "NotchSquareTopFlangeOnlyTop_I"; } }
        public static string IDNotchSquareTopFlangeOnlyTop_L { get { return "NotchSquareTopFlangeOnlyTop_L"; } }
        public static string IDNotchSquareTopFlangeOnlyTop_U { get { return "NotchSquareTopFlangeOnlyTop_U"; } }
        public static string IDNotchSquareTopFlangeTop_Partial_I { get { return "NotchSquareTopFlangeTop_Partial_I"; } }
        public static string IDNotchSquareWebFrontBot_I { get { return "NotchSquareWebFrontBot_I"; } }
        public static string IDNotchSquareWebFrontBot_L { get { return "NotchSquareWebFrontBot_L"; } }
        public static string IDNotchSquareWebFrontBot_T { get { return "NotchSquareWebFrontBot_T"; } }
        public static string IDNotchSquareWebFrontBot_U { get { return "NotchSquareWebFrontBot_U"; } }
        public static string IDNotchSquareWebFrontOnlyTop_L { get { return "NotchSquareWebFrontOnlyTop_L"; } }
        public static string IDNotchSquareWebFrontTop_I { get { return "NotchSquareWebFrontTop_I"; } }
        public static string IDNotchSquareWebFrontTop_T { get { return "NotchSquareWebFrontTop_T"; } }
        public static string IDNotchSquareWebFrontTop_U { get { return "NotchSquareWebFrontTop_U"; } }
        #endregion

        #region Constants
        /// <summary>
        /// SetCornerDefaults gives these width, height and radius values to every corner,
        /// depth-axis and middle notch variable set. SetCentreDefaults reuses the width and radius,
        /// and offsets b and d by minus the radius.
        /// </summary>
        public const double DefaultNotchWidth = 100.0;
        public const double DefaultNotchHeight = 40.0;
        public const double DefaultNotchRadius = 10.0;

        // Variable names of a centre notch: a the depth into the piece, b the offset from the top,
        // c the notch height, d the rest to the bottom, r the corner radius.
        public const string CentreNotchComponentWidth0 = "a";
        public const string CentreNotchComponentWidth1 = "a";
        public const string CentreNotchComponentHeight0 = "b";
        public const string CentreNotchComponentHeight1 = "c";
        public const string CentreNotchComponentHeight2 = "d";
        public const string CentreNotchComponentRadius0 = "r";
        public const string CentreNotchComponentRadius1 = "r";

        public const string NotchComponent_DiagramWidthExpression = "diagramWidth";
        public const string NotchComponent_DiagramHeightExpression = "diagramHeight";
        #endregion

        #region Fields
        /// <summary>
        /// AddPattern fills these two collections together, and they must hold the same patterns:
        /// the list keeps registration order and the dictionary gives lookup by ID.
        /// </summary>
        private readonly List<CopePattern> mPatterns = new List<CopePattern>();
        private readonly Dictionary<string, CopePattern> mPatternsByID = new Dictionary<string, CopePattern>();
        /// <summary>
        /// Holds the pattern a Build_* method is assembling. Each Add*Notch helper sets defaults on
        /// it and registers it, so a builder must assign a new pattern before each helper call. If
        /// it does not, the same object and ID are added again and Dictionary.Add throws.
        /// </summary>
        private CopePattern mBuildCopePattern;

        /// <summary>
        /// BuildEdgePatterns makes these unit lines and quarter arcs once, and the corner paths
        /// below then hold them by reference.
        /// </summary>
        private EdgePattern mEdgeLineVerticalDown, mEdgeLineVerticalUp, mEdgeLineHorizRight, mEdgeLineHorizLeft;
        private EdgePattern mArcEdgeTRQuadrantCWRathole, mArcEdgeBRQuadrantCWRathole, mArcEdgeTLQuadrantCWRathole;
        private EdgePattern mArcEdgeBLQuadrantACWRathole, mArcEdgeBRQuadrantACWRathole;

        /// <summary>
        /// Built in BuildEdgePatterns so the Build_* methods can hand whole lists of shapes, sides
        /// and faces to a pattern.
        /// </summary>
        private List<ShapeType> mProfilesI, mProfilesU, mProfilesL, mProfilesT, mProfilesM, mProfilesB, mProfilesUL, mProfilesAll;
        private List<CopeSide> mSidesLeftRight, mSidesAll;
        private List<FaceType> mCopingAxisWeb, mCopingAxisFlanges, mCopingAxisAll_FlangesFirst;
        private List<FaceType> mCopingAxisBotFlangeAndWebFront, mCopingAxisBotFlangeAndWebRear;
        private List<FaceType> mCopingAxisTopFlangeAndWebFront, mCopingAxisTopFlangeAndWebRear;

        /// <summary>
        /// BuildNotchSquareComponents fills these variable binding sets. The WF, WR, TF and BF sets
        /// bind to the profiles built with FaceType.WebFront, WebRear, TopFlange and BotFlange,
        /// through the face prefixes "wf", "wr", "tf" and "bf".
        /// </summary>
        private NotchSquareComponents mNotchSquareWFTopComponents, mNotchSquareWFBotComponents;
        private NotchSquareComponents mNotchSquareTFTopComponents, mNotchSquareTFBotComponents;
        private NotchSquareComponents mNotchSquareBFTopComponents, mNotchSquareBFBotComponents;
        private NotchSquareComponents mDepthAxisNotchSquareWFTopComponents, mDepthAxisNotchSquareWFBotComponents;
        private NotchSquareComponents mDepthAxisNotchSquareWRTopComponents, mDepthAxisNotchSquareWRBotComponents;
        private NotchSquareComponents mMidNotchSquareWFTopComponents, mMidNotchSquareWFBotComponents;
        private NotchSquareComponents mMidNotchSquareTFTopComponents, mMidNotchSquareTFBotComponents;
        private NotchSquareComponents mMidNotchSquareBFTopComponents, mMidNotchSquareBFBotComponents;
        private NotchSquareCentreComponents mNotchSquareCentreBFComponents, mNotchSquareCentreTFComponents, mNotchSquareCentreWFComponents;

        // corner notch profiles, plain (optional round) and with rathole
        private ProfilePattern mNotchSquareWFTopProfileCutThrough, mNotchSquareWFBotProfileCutThrough;
        /// <summary>
        /// For the plain notch the web faces get only cut-through profiles, while both flanges also
        /// get a profile that is not cut through.
        /// </summary>
        private ProfilePattern mNotchSquareWRTopProfileCutThrough, mNotchSquareWRBotProfileCutThrough;
        private ProfilePattern mNotchSquareTFTopProfile, mNotchSquareTFBotProfile, mNotchSquareTFTopProfileCutThrough, mNotchSquareTFBotProfileCutThrough;
        private ProfilePattern mNotchSquareBFTopProfile, mNotchSquareBFBotProfile, mNotchSquareBFTopProfileCutThrough, mNotchSquareBFBotProfileCutThrough;
        private ProfilePattern mNotchSquareRatholeWFTopProfile, mNotchSquareRatholeWFBotProfile, mNotchSquareRatholeWFTopProfileCutThrough, mNotchSquareRatholeWFBotProfileCutThrough;
        private ProfilePattern mNotchSquareRatholeWRTopProfile, mNotchSquareRatholeWRBotProfile, mNotchSquareRatholeWRTopProfileCutThrough, mNotchSquareRatholeWRBotProfileCutThrough;
        private ProfilePattern mNotchSquareRatholeTFTopProfile, mNotchSquareRatholeTFBotProfile, mNotchSquareRatholeTFTopProfileCutThrough, mNotchSquareRatholeTFBotProfileCutThrough;
        private ProfilePattern mNotchSquareRatholeBFTopProfile, mNotchSquareRatholeBFBotProfile, mNotchSquareRatholeBFTopProfileCutThrough, mNotchSquareRatholeBFBotProfileCutThrough;

        // centre notch, filled by BuildNotchSquareCentreRatholeComponents
        private List<EdgePattern> mNotchSquareRatholeCentrePattern;
        private ProfilePattern mNotchSquareRatholeCentreBFProfile, mNotchSquareRatholeCentreTFProfile;
        private ProfilePattern mNotchSquareRatholeCentreBFProfileCutThrough, mNotchSquareRatholeCentreTFProfileCutThrough;
        private ProfilePattern mNotchSquareRatholeCentreWFProfile, mNotchSquareRatholeCentreWRProfile;
        private ProfilePattern mNotchSquareRatholeCentreWFProfileCutThrough, mNotchSquareRatholeCentreWRProfileCutThrough;

        // middle notch, filled by BuildNotchSquareMidRatholeComponents
        private List<EdgePattern> mMidNotchSquareRatholeEdgePatternProfileBot, mMidNotchSquareRatholeEdgePatternProfileTop;
        private ProfilePattern mMidNotchSquareRatholeBFBotProfileCutThrough, mMidNotchSquareRatholeTFTopProfileCutThrough;
        private ProfilePattern mMidNotchSquareRatholeBFTopProfileCutThrough, mMidNotchSquareRatholeTFBotProfileCutThrough;
        private ProfilePattern mMidNotchSquareRatholeBFBotProfile, mMidNotchSquareRatholeTFTopProfile;
        private ProfilePattern mMidNotchSquareRatholeBFTopProfile, mMidNotchSquareRatholeTFBotProfile;
        private ProfilePattern mMidNotchSquareRatholeWFTopProfileCutThrough, mMidNotchSquareRatholeWFBotProfileCutThrough;
        private ProfilePattern mMidNotchSquareRatholeWRTopProfileCutThrough, mMidNotchSquareRatholeWRBotProfileCutThrough;
        #endregion

        /// <summary>
        /// The calls run in a fixed order. BuildEdgePatterns must come before
        /// BuildNotchSquareComponents, because its path lists read the edge fields and would
        /// otherwise hold nulls. The component builders run before the Build_* registrars, and the
        /// order of the registrars becomes the order of Patterns.
        /// </summary>
        private CopeLibrary()
        {
            BuildEdgePatterns();
            BuildNotchSquareComponents();
            BuildNotchSquareCentreRatholeComponents();
            BuildNotchSquareMidRatholeComponents();

            Build_SquareNotch_I();
            Build_SquareNotch_U();
            Build_SquareNotch_L();
            Build_SquareNotch_T();
            Build_SquareNotchRathole_Shared();
            Build_SquareNotchRathole_B();
            Build_SquareNotchRathole_I();
            Build_SquareNotchRathole_U();
            Build_SquareNotchRathole_L();
            Build_SquareNotchRathole_T();
            Build_SquareNotchRathole_M();
            BuildNotchSquareCentreRatholeLibrary();
            BuildNotchSquareMidRatholeLibrary();
            BuildTestLibrary();
            BuildUnknownLibrary();
        }

        /// <summary>
        /// Returns _impl.Value; IsValidCopePatternID reaches the dictionary through this property.
        /// </summary>
        public static CopeLibrary Instance { get { return _impl.Value; } }

        /// <summary>Every pattern, in the order the builders register them.</summary>
        public List<CopePattern> Patterns { get { return mPatterns; } }

        /// <summary>
        /// Indexes the dictionary directly, so an unknown ID throws KeyNotFoundException and a null
        /// ID throws ArgumentNullException. Call IsValidCopePatternID first when the ID comes from
        /// outside.
        /// </summary>
        public CopePattern GetPattern(string id)
        {
            return mPatternsByID[id];
        }

        /// <summary>
        /// The null test comes first because Dictionary.ContainsKey throws on a null key; with it,
        /// null simply yields false.
        /// </summary>
        public static bool IsValidCopePatternID(string id)
        {
            return id != null && Instance.mPatternsByID.ContainsKey(id);
        }

        /// <summary>
        /// True when name belongs to the span, radius or angle name set. The sets are checked in
        /// that order and the check stops at the first hit.
        /// </summary>
        public static bool IsValidVarName(string name)
        {
            return SpanVariableNames.Contains(name) || RadiusVariableNames.Contains(name) || AngleVariableNames.Contains(name);
        }

        private void AddPattern(CopePattern pattern)
        {
            // The dictionary is filled first, so a duplicate or null ID throws there before the
            // list is touched, and the two collections stay in step.
            mPatternsByID.Add(pattern.ID, pattern);
            mPatterns.Add(pattern);
        }

        #region Builders of the shared parts
        private void BuildEdgePatterns()
        {
            // Straight edges are stored as unit direction vectors: down, up, right and left.
            mEdgeLineVerticalDown = new EdgePattern(new Vector2(0, -1));
            mEdgeLineVerticalUp = new EdgePattern(new Vector2(0, 1));
            mEdgeLineHorizRight = new EdgePattern(new Vector2(1, 0));
            mEdgeLineHorizLeft = new EdgePattern(new Vector2(-1, 0));
            // quarter arcs: start and end angle seen from the centre
            mArcEdgeTRQuadrantCWRathole = new EdgePattern(90, 0, true);
            // The bool matches CW or ACW in each name. The clockwise arcs run to a smaller angle
            // (90 to 0, 0 to -90, 180 to 90), and the anticlockwise ones run to a larger angle
            // (180 to 270, 270 to 360).
            mArcEdgeBRQuadrantCWRathole = new EdgePattern(0, -90, true);
            mArcEdgeTLQuadrantCWRathole = new EdgePattern(180, 90, true);
            mArcEdgeBLQuadrantACWRathole = new EdgePattern(180, 270, false);
            mArcEdgeBRQuadrantACWRathole = new EdgePattern(270, 360, false);

            // Enum.GetValues lists every ShapeType member, so mProfilesAll picks up a new member
            // with no change here.
            var allShapes = Enum.GetValues(typeof(ShapeType)).Cast<ShapeType>();
            mProfilesI = new List<ShapeType> { ShapeType.IBeam };
            mProfilesU = new List<ShapeType> { ShapeType.Channel };
            mProfilesL = new List<ShapeType> { ShapeType.Angle };
            mProfilesT = new List<ShapeType> { ShapeType.TSection };
            mProfilesM = new List<ShapeType> { ShapeType.RectangularHollow };
            // B is the one list other than All and UL that names more than one shape. UL combines
            // the shapes of U and L.
            mProfilesB = new List<ShapeType> { ShapeType.Plate, ShapeType.ColdRolled };
            mProfilesUL = new List<ShapeType> { ShapeType.Channel, ShapeType.Angle };
            mProfilesAll = allShapes.ToList();

            mSidesLeftRight = new List<CopeSide> { CopeSide.Left, CopeSide.Right };
            // Left and right alone for some patterns; all four sides for the others.
            mSidesAll = new List<CopeSide> { CopeSide.Left, CopeSide.Right, CopeSide.Top, CopeSide.Bot };

            mCopingAxisWeb = new List<FaceType> { FaceType.WebFront, FaceType.WebRear };
            mCopingAxisFlanges = new List<FaceType> { FaceType.TopFlange, FaceType.BotFlange };
            // The order is top flange, bottom flange, web front, web rear.
            mCopingAxisAll_FlangesFirst = new List<FaceType> { FaceType.TopFlange, FaceType.BotFlange, FaceType.WebFront, FaceType.WebRear };
            mCopingAxisBotFlangeAndWebFront = new List<FaceType> { FaceType.BotFlange, FaceType.WebFront };
            mCopingAxisBotFlangeAndWebRear = new List<FaceType> { FaceType.BotFlange, FaceType.WebRear };
            mCopingAxisTopFlangeAndWebFront = new List<FaceType> { FaceType.TopFlange, FaceType.WebFront };
            mCopingAxisTopFlangeAndWebRear = new List<FaceType> { FaceType.TopFlange, FaceType.WebRear };
        }

        /// <summary>
        /// The corner notch paths (top: down, round, left to the end; bottom: right, round, down) with
        /// their profiles, and the component sets of corner, depth-axis, middle and centre notches.
        /// </summary>
        private void BuildNotchSquareComponents()
        {
            // The rathole paths hold the shared arc objects themselves. The top path goes down,
            // then clockwise from 0 to -90 degrees, then left. That arc starts heading down and
            // ends heading left, so it meets both lines on their own direction. The bottom path
            // goes right, then from 90 to 0 degrees, then down, and its arc heads right and then
            // down.
            var ratholeTop = new List<EdgePattern> { mEdgeLineVerticalDown, mArcEdgeBRQuadrantCWRathole, mEdgeLineHorizLeft };
            var ratholeBot = new List<EdgePattern> { mEdgeLineHorizRight, mArcEdgeTRQuadrantCWRathole, mEdgeLineVerticalDown };
            // the plain notch's round may be left out
            var plainTop = new List<EdgePattern> { mEdgeLineVerticalDown, mArcEdgeBRQuadrantCWRathole.CloneAndSetOptional(), mEdgeLineHorizLeft };
            // The paths use CloneAndSetOptional results rather than the shared arcs. Marking the
            // round optional therefore leaves the arc objects in the rathole paths as they are.
            var plainBot = new List<EdgePattern> { mEdgeLineHorizRight, mArcEdgeTRQuadrantCWRathole.CloneAndSetOptional(), mEdgeLineVerticalDown };

            // One list object goes to several profiles: plainTop goes to every Top profile and
            // plainBot to every Bot profile. The bool is true for the CutThrough fields and false
            // for the others.
            mNotchSquareWFTopProfileCutThrough = new ProfilePattern(FaceType.WebFront, CopeSpan.Top, true, plainTop);
            mNotchSquareWFBotProfileCutThrough = new ProfilePattern(FaceType.WebFront, CopeSpan.Bot, true, plainBot);
            mNotchSquareWRTopProfileCutThrough = new ProfilePattern(FaceType.WebRear, CopeSpan.Top, true, plainTop);
            mNotchSquareWRBotProfileCutThrough = new ProfilePattern(FaceType.WebRear, CopeSpan.Bot, true, plainBot);
            mNotchSquareTFTopProfile = new ProfilePattern(FaceType.TopFlange, CopeSpan.Top, false, plainTop);
            mNotchSquareTFBotProfile = new ProfilePattern(FaceType.TopFlange, CopeSpan.Bot, false, plainBot);
            mNotchSquareTFTopProfileCutThrough = new ProfilePattern(FaceType.TopFlange, CopeSpan.Top, true, plainTop);
            mNotchSquareTFBotProfileCutThrough = new ProfilePattern(FaceType.TopFlange, CopeSpan.Bot, true, plainBot);
            mNotchSquareBFTopProfile = new ProfilePattern(FaceType.BotFlange, CopeSpan.Top, false, plainTop);
            mNotchSquareBFBotProfile = new ProfilePattern(FaceType.BotFlange, CopeSpan.Bot, false, plainBot);
            mNotchSquareBFTopProfileCutThrough = new ProfilePattern(FaceType.BotFlange, CopeSpan.Top, true, plainTop);
            mNotchSquareBFBotProfileCutThrough = new ProfilePattern(FaceType.BotFlange, CopeSpan.Bot, true, plainBot);

            // Rathole profiles exist for all four faces, each in both forms, all built on the two
            // rathole paths.
            mNotchSquareRatholeWFTopProfile = new ProfilePattern(FaceType.WebFront, CopeSpan.Top, false, ratholeTop);
            mNotchSquareRatholeWFBotProfile = new ProfilePattern(FaceType.WebFront, CopeSpan.Bot, false, ratholeBot);
            mNotchSquareRatholeWFTopProfileCutThrough = new ProfilePattern(FaceType.WebFront, CopeSpan.Top, true, ratholeTop);
            mNotchSquareRatholeWFBotProfileCutThrough = new ProfilePattern(FaceType.WebFront, CopeSpan.Bot, true, ratholeBot);
            mNotchSquareRatholeWRTopProfile = new ProfilePattern(FaceType.WebRear, CopeSpan.Top, false, ratholeTop);
            mNotchSquareRatholeWRBotProfile = new ProfilePattern(FaceType.WebRear, CopeSpan.Bot, false, ratholeBot);
            mNotchSquareRatholeWRTopProfileCutThrough = new ProfilePattern(FaceType.WebRear, CopeSpan.Top, true, ratholeTop);
            mNotchSquareRatholeWRBotProfileCutThrough = new ProfilePattern(FaceType.WebRear, CopeSpan.Bot, true, ratholeBot);
            mNotchSquareRatholeTFTopProfile = new ProfilePattern(FaceType.TopFlange, CopeSpan.Top, false, ratholeTop);
            mNotchSquareRatholeTFBotProfile = new ProfilePattern(FaceType.TopFlange, CopeSpan.Bot, false, ratholeBot);
            mNotchSquareRatholeTFTopProfileCutThrough = new ProfilePattern(FaceType.TopFlange, CopeSpan.Top, true, ratholeTop);
            mNotchSquareRatholeTFBotProfileCutThrough = new ProfilePattern(FaceType.TopFlange, CopeSpan.Bot, true, ratholeBot);
            mNotchSquareRatholeBFTopProfile = new ProfilePattern(FaceType.BotFlange, CopeSpan.Top, false, ratholeTop);
            mNotchSquareRatholeBFBotProfile = new ProfilePattern(FaceType.BotFlange, CopeSpan.Bot, false, ratholeBot);
            mNotchSquareRatholeBFTopProfileCutThrough = new ProfilePattern(FaceType.BotFlange, CopeSpan.Top, true, ratholeTop);
            mNotchSquareRatholeBFBotProfileCutThrough = new ProfilePattern(FaceType.BotFlange, CopeSpan.Bot, true, ratholeBot);

            // corner notch: a width, b height, r round; the depth axis of a partial-depth notch: e, f, s
            mNotchSquareWFTopComponents = CornerTop("wf", "a", "b", "r");
            // In each entry the digit is the edge's place in the path, and 1 is the arc in both
            // corner paths.
            mNotchSquareWFBotComponents = CornerBot("wf", "a", "b", "r");
            mNotchSquareTFTopComponents = CornerTop("tf", "a", "b", "r");
            mNotchSquareTFBotComponents = CornerBot("tf", "a", "b", "r");
            mNotchSquareBFTopComponents = CornerTop("bf", "a", "b", "r");
            mNotchSquareBFBotComponents = CornerBot("bf", "a", "b", "r");
            // The depth-axis sets cover only the web faces, wf and wr. They use their own names e,
            // f and s, so their defaults are keyed apart from a, b and r of the notch they go
            // with.
            mDepthAxisNotchSquareWFTopComponents = CornerTop("wf", "e", "f", "s");
            mDepthAxisNotchSquareWFBotComponents = CornerBot("wf", "e", "f", "s");
            mDepthAxisNotchSquareWRTopComponents = CornerTop("wr", "e", "f", "s");
            mDepthAxisNotchSquareWRBotComponents = CornerBot("wr", "e", "f", "s");

            // middle notch: a placement from the piece's start, b width, c height, r round
            mMidNotchSquareWFTopComponents = Mid("wf", true);
            // Top and bottom differ only in which of edges 0 and 4 has its y negated (see Mid).
            mMidNotchSquareWFBotComponents = Mid("wf", false);
            mMidNotchSquareTFTopComponents = Mid("tf", true);
            mMidNotchSquareTFBotComponents = Mid("tf", false);
            mMidNotchSquareBFTopComponents = Mid("bf", true);
            mMidNotchSquareBFBotComponents = Mid("bf", false);

            // Centre sets are made for the bottom flange, top flange and web front.
            mNotchSquareCentreBFComponents = Centre("bf");
            mNotchSquareCentreTFComponents = Centre("tf");
            mNotchSquareCentreWFComponents = Centre("wf");
        }

        /// <summary>
        /// In the top path edge 0 runs down and edge 2 runs left, so both are negated to give
        /// positive sizes. For example, CornerTop("wf", "a", "b", "r") yields a=-wf2.x, b=-wf0.y
        /// and r=wf1.radius.
        /// </summary>
        private static NotchSquareComponents CornerTop(string face, string width, string height, string radius)
        {
            return new NotchSquareComponents(width + "=-" + face + "2.x", height + "=-" + face + "0.y", radius + "=" + face + "1.radius");
        }

        /// <summary>
        /// In the bottom path edge 0 runs right and is taken as is, while edge 2 runs down and is
        /// negated. For example, CornerBot("tf", "a", "b", "r") yields a=tf0.x, b=-tf2.y and
        /// r=tf1.radius.
        /// </summary>
        private static NotchSquareComponents CornerBot(string face, string width, string height, string radius)
        {
            return new NotchSquareComponents(width + "=" + face + "0.x", height + "=-" + face + "2.y", radius + "=" + face + "1.radius");
        }

        /// <summary>
        /// Binds b to edge 2's x, c to the y of edges 0 and 4, r to arcs 1 and 3, and a to edge 0's
        /// midOrigin. Because names repeat, both sides share one height and both arcs one radius.
        /// Width, Height and Radius are the first three entries, so SetCornerDefaults reaches b, c
        /// and r.
        /// </summary>
        private static NotchSquareComponents Mid(string face, bool top)
        {
            // For top this gives c=-f0.y and c=f4.y; for bottom, c=-f4.y and c=f0.y. So c comes
            // out positive on both edges when the negated edge is the one with negative y.
            string down = top ? "0" : "4", up = top ? "4" : "0";
            return new NotchSquareComponents("b=" + face + "2.x", "c=-" + face + down + ".y", "r=" + face + "1.radius",
                "c=" + face + up + ".y", "r=" + face + "3.radius", "a=" + face + "0.midOrigin");
        }

        /// <summary>
        /// These entries carry no "name=" part. For "bf" they are bf1.x, -bf5.x, -bf0.y, -bf3.y,
        /// -bf6.y, bf2.radius and bf4.radius: two x sizes, three y sizes and two radii. That is the
        /// same count and grouping as the CentreNotchComponent constants a, a, b, c, d, r, r.
        /// </summary>
        private static NotchSquareCentreComponents Centre(string face)
        {
            return new NotchSquareCentreComponents(face + "1.x", "-" + face + "5.x", "-" + face + "0.y", "-" + face + "3.y", "-" + face + "6.y",
                face + "2.radius", face + "4.radius");
        }
        #endregion

        #region Add*Notch: defaults and registration of mBuildCopePattern
        // heightFraction: the part of the face height added to the default notch height (0.5 reaches
        // past the web of a flange notch).
        private void AddStandardSquareNotch(double heightFraction, NotchSquareComponents components)
        {
            // Here the components only supply variable names; heightFraction applies to the height
            // variable alone.
            SetCornerDefaults(heightFraction, components);
            AddPattern(mBuildCopePattern);
        }

        private void AddPartialDepthSquareNotch(double heightFraction, NotchSquareComponents components, NotchSquareComponents depthAxisComponents)
        {
            // Both sets get defaults on the one pattern. The depth axis gets fraction 0, so its
            // height f gets no share of the face height.
            SetCornerDefaults(heightFraction, components);
            SetCornerDefaults(0, depthAxisComponents);
            AddPattern(mBuildCopePattern);
        }

        /// <summary>
        /// Defaults are keyed by the text before "=". For the wf top corner set with heightFraction
        /// 0.5, a gets 100 with fraction 0, b gets 40 with fraction 0.5, and r gets 10 with
        /// fraction 0.
        /// </summary>
        private void SetCornerDefaults(double heightFraction, NotchSquareComponents components)
        {
            mBuildCopePattern.SetDefault(VariableName(components.Width), DefaultNotchWidth, 0);
            mBuildCopePattern.SetDefault(VariableName(components.Height), DefaultNotchHeight, heightFraction);
            mBuildCopePattern.SetDefault(VariableName(components.Radius), DefaultNotchRadius, 0);
        }

        private void AddStandardMidSquareNotch(NotchSquareComponents components)
        {
            // Unlike the corner helpers, this one adds all six component entries to the pattern
            // itself. Then a gets 0 plus half, and b, c and r get the corner defaults, because
            // Width, Height and Radius of a middle set are b, c and r.
            mBuildCopePattern.AddEdgeComponents(components.All);
            mBuildCopePattern.SetDefault("a", 0, 0.5);
            SetCornerDefaults(0, components);
            AddPattern(mBuildCopePattern);
        }

        private void AddStandardCentreNotch(NotchSquareCentreComponents components)
        {
            // Centre binding entries and defaults are added in SetCentreDefaults, then the pattern
            // is registered.
            SetCentreDefaults(components);
            AddPattern(mBuildCopePattern);
        }

        private void AddPartialDepthCentreNotch(NotchSquareCentreComponents components, NotchSquareComponents depthAxisComponents)
        {
            SetCentreDefaults(components);
            // Only the three main depth-axis entries are added; a set from CornerTop or CornerBot
            // has no others.
            mBuildCopePattern.AddEdgeComponents(new string[] { depthAxisComponents.Width, depthAxisComponents.Height, depthAxisComponents.Radius });
            SetCornerDefaults(0, depthAxisComponents);
            AddPattern(mBuildCopePattern);
        }

        // The centre notch sits in the middle of the face: b = d = 0.35 H - r, c = 0.3 H.
        private void SetCentreDefaults(NotchSquareCentreComponents components)
        {
            mBuildCopePattern.AddEdgeComponents(components.Width);
            mBuildCopePattern.AddEdgeComponents(components.Height);
            mBuildCopePattern.AddEdgeComponents(components.Radius);
            // As an example, read SetDefault's last argument as a share of a face height of 300.
            // Then b = d = -10 + 105 = 95 and c = 90, and b + c + d plus the two radii (2 x 10)
            // give 300. The offsets, the notch and its rounds thus fill the face height exactly.
            mBuildCopePattern.SetDefault(CentreNotchComponentWidth0, DefaultNotchWidth, 0);
            mBuildCopePattern.SetDefault(CentreNotchComponentHeight0, -DefaultNotchRadius, 0.35);
            mBuildCopePattern.SetDefault(CentreNotchComponentHeight1, 0, 0.3);
            mBuildCopePattern.SetDefault(CentreNotchComponentHeight2, -DefaultNotchRadius, 0.35);
            mBuildCopePattern.SetDefault(CentreNotchComponentRadius0, DefaultNotchRadius, 0);
        }

        /// <summary>
        /// Returns the text before the first "=", so "b=-wf0.y" gives "b". An entry with no "="
        /// makes IndexOf return -1 and Substring throw ArgumentOutOfRangeException. Centre entries
        /// have no "=" and are not passed here; SetCentreDefaults names them through the constants
        /// instead.
        /// </summary>
        private static string VariableName(string component)
        {
            return component.Substring(0, component.IndexOf('='));
        }
        #endregion

        #region Delegate matches
        /// <summary>
        /// True when on one of the faces args name (args[0], args[1]) an edge the cope cuts crosses both
        /// faces of the inner plate there (the web, in the middle of a flange). args[2] is the Side the
        /// cope is seen from, read as an Int32 so a boxed 0 and Side.Left are one; the plate faces run
        /// along the piece, so a crossing is the same seen from either side.
        /// </summary>
        private bool DelegateMatch_EdgeIntersectsBothFacesOfAnyInnerPlate(CopeParameters copeParameters, List<ValueType> args)
        {
            // Fewer than three entries in args make the list indexer throw, and args[0] and
            // args[1] must unbox as FaceType.
            Side side = (Side)Convert.ToInt32(args[2]);
            // The inner plate's thickness is the web thickness of the section of
            // Piece.OriginalPiece.
            double plate = copeParameters.Cope.Piece.OriginalPiece.Section.WebThickness;
            // Returns at the first face with a crossing edge; the second face is checked only when
            // the first has none.
            foreach (FaceType face in new[] { (FaceType)args[0], (FaceType)args[1] })
            {
                // The band is centred on half the face height. For a face 200 high and a plate 10
                // thick, low is 95 and high is 105. An edge from y 90 to 110 spans the band and
                // matches, while one from 96 to 110 does not. The ends count, so an edge from
                // exactly 95 to 105 matches, and Min and Max let Start and End come in either
                // order.
                double middle = copeParameters.Cope.FaceHeight(face) / 2.0;
                double low = middle - plate / 2.0, high = middle + plate / 2.0;
                if (copeParameters.Cope.ProfileEdges(copeParameters, face).Any(e => Math.Min(e.Start.Y, e.End.Y) <= low && Math.Max(e.Start.Y, e.End.Y) >= high))
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Reads neither argument and returns false for any input.
        /// </summary>
        private bool DelegateMatch_Never(CopeParameters copeParameters, List<ValueType> args)
        {
            return false;
        }
        #endregion

        /// <summary>A notch's width, height and radius entries ("name=expression"), with any more it binds.</summary>
        internal class NotchSquareComponents
        {
            /// <summary>
            /// Width, Height and Radius are kept as the first three entries of All, followed by any
            /// extra entries in the order given; a call with no extras gives an All of three. The
            /// private setters keep all four fixed after construction.
            /// </summary>
            public NotchSquareComponents(string width, string height, string radius, params string[] more)
            {
                Width = width;
                Height = height;
                Radius = radius;
                All = new[] { width, height, radius }.Concat(more).ToArray();
            }

            public string Width { get; private set; }
            public string Height { get; private set; }
            public string Radius { get; private set; }
            public string[] All { get; private set; }
        }
    }
}
