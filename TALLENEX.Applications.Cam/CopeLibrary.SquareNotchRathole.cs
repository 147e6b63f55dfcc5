/*
 * Registers the square corner-notch-with-rathole cope patterns for the mProfilesUL set and the B,
 * I, U and L section families. Each block assigns a new CopePattern to the shared
 * mBuildCopePattern field, with an ID, a display name, a profile set, mSidesLeftRight, a coping
 * axis and Flags.None. It then adds the profile patterns a part must show, one or two
 * edge-component arrays in Width, Height, Radius order and sometimes a delegate match. It ends
 * with AddStandardSquareNotch or AddPartialDepthSquareNotch. Each new CopePattern replaces the
 * field, so every Add call for a pattern must come before the next assignment.
 */
using System;
using System.Collections.Generic;

using TALLENEX.Shared.Geometry;


namespace TALLENEX.Applications.Cam
{
    public partial class CopeLibrary
    {
        //---------------------------------------------------------------------
        //  F u n c t i o n s   -   S q u a r e   N o t c h   R a t h o l e 
        //---------------------------------------------------------------------
        #region Functions - Notch Square - Rathole
        private void Build_SquareNotchRathole_Shared()
        {
           // Full-depth notch for profiles shared across section families: both web faces must be
           // cut over the full span with a vertical downward edge, and both flange cut-through
           // profiles must be present. Matching reads this pattern's Width, Height and Radius from
           // the top-flange-bottom components.
           mBuildCopePattern = new CopePattern(IDNotchSquareRatholeBotFlangeTop_Full_UL, CamViewerStrings.CopeNameCornerNotchSquareFullDepth, mProfilesUL, mSidesLeftRight, mCopingAxisFlanges, CopePattern.Flags.None);
            mBuildCopePattern.AddProfilePattern(new ProfilePattern(FaceType.WebFront, CopeSpan.Full, true, mEdgeLineVerticalDown));
            mBuildCopePattern.AddProfilePattern(new ProfilePattern(FaceType.WebRear, CopeSpan.Full, true, mEdgeLineVerticalDown));
            // The two flange cut-throughs come from opposite ends of the two flanges: the top
            // flange's bottom with the bottom flange's top.
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeTFBotProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeBFTopProfileCutThrough);
            // The same mNotchSquareTFBotComponents set goes to AddEdgeComponents and to
            // AddStandardSquareNotch below. Every block in this file passes one set to both
            // places, so change them together.
            mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareTFBotComponents.Width, mNotchSquareTFBotComponents.Height, mNotchSquareTFBotComponents.Radius });
            // Passes 0.0 because this pattern adds no inner-plate delegate match.
            AddStandardSquareNotch(0.0, mNotchSquareTFBotComponents);
        }
        //---B and C Profiles Only---
        private void Build_SquareNotchRathole_B()
        {
           // B and C web notches carry no flange profile pattern; only the paired web cut-throughs
           // identify them. Each web-front notch is paired with the opposite end on the web rear
           // (front top with rear bottom, front bottom with rear top), because a through cut shows
           // up on both web faces.
           mBuildCopePattern = new CopePattern(IDNotchSquareRatholeWebFrontTop_B, CamViewerStrings.CopeNameCornerNotchSquare, mProfilesB, mSidesLeftRight, mCopingAxisWeb, CopePattern.Flags.None);
           // The web-front-top cut-through is paired with the web-rear-bottom one, and the edge
           // components come from the web-front-top set.
           mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWFTopProfileCutThrough);
           mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWRBotProfileCutThrough);
           mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareWFTopComponents.Width, mNotchSquareWFTopComponents.Height, mNotchSquareWFTopComponents.Radius });
           // Edge components and the final call both use mNotchSquareWFTopComponents, so the
           // Width, Height and Radius arrays read during matching come from the same set.
           AddStandardSquareNotch(0.0, mNotchSquareWFTopComponents);

           // Mirror of the block above. The front and rear ends swap, and the edge components
           // switch to the web-front-bottom set.
           mBuildCopePattern = new CopePattern(IDNotchSquareRatholeWebFrontBot_B, CamViewerStrings.CopeNameCornerNotchSquare, mProfilesB, mSidesLeftRight, mCopingAxisWeb, CopePattern.Flags.None);
           mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWFBotProfileCutThrough);
           mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWRTopProfileCutThrough);
           mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareWFBotComponents.Width, mNotchSquareWFBotComponents.Height, mNotchSquareWFBotComponents.Radius });
           // Neither B pattern adds a delegate match, so both pass 0.0.
           AddStandardSquareNotch(0.0, mNotchSquareWFBotComponents);

        }
        //---I Profile Only---
        private void Build_SquareNotchRathole_I()
        {

            mBuildCopePattern = new CopePattern(IDNotchSquareRatholeWebFrontTop_I, CamViewerStrings.CopeNameCornerNotchSquare, mProfilesI, mSidesLeftRight, mCopingAxisWeb, CopePattern.Flags.None);
            mBuildCopePattern.AddProfilePattern(new ProfilePattern(FaceType.TopFlange, CopeSpan.Full, false, mEdgeLineVerticalDown));
            // These are the same two web cut-throughs used by the B web-front-top pattern. The
            // added TopFlange profile is the only difference in what a part must show.
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWFTopProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWRBotProfileCutThrough);
            mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareWFTopComponents.Width, mNotchSquareWFTopComponents.Height, mNotchSquareWFTopComponents.Radius });
            AddStandardSquareNotch(0.0, mNotchSquareWFTopComponents);

            mBuildCopePattern = new CopePattern(IDNotchSquareRatholeWebFrontBot_I, CamViewerStrings.CopeNameCornerNotchSquare, mProfilesI, mSidesLeftRight, mCopingAxisWeb, CopePattern.Flags.None);
            mBuildCopePattern.AddProfilePattern(new ProfilePattern(FaceType.BotFlange, CopeSpan.Full, false, mEdgeLineVerticalDown));
            // The front-bottom with rear-top pairing is the same one the B web-front-bottom
            // pattern uses.
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWFBotProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWRTopProfileCutThrough);
            mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareWFBotComponents.Width, mNotchSquareWFBotComponents.Height, mNotchSquareWFBotComponents.Radius });
            AddStandardSquareNotch(0.0, mNotchSquareWFBotComponents);

            // Full-depth flange notches use the flanges as the coping axis. The web faces must be
            // cut over their full span, and the flange cut-through on the other flange is paired
            // in reverse (bottom flange top with top flange bottom).
            mBuildCopePattern = new CopePattern(IDNotchSquareRatholeBotFlangeTop_Full_I, CamViewerStrings.CopeNameCornerNotchSquareFullDepth, mProfilesI, mSidesLeftRight, mCopingAxisFlanges, CopePattern.Flags.None);
            // Both web faces are required over the full span with the flag true, the same profile
            // patterns the mProfilesUL full-depth pattern uses.
            mBuildCopePattern.AddProfilePattern(new ProfilePattern(FaceType.WebFront, CopeSpan.Full, true, mEdgeLineVerticalDown));
            mBuildCopePattern.AddProfilePattern(new ProfilePattern(FaceType.WebRear, CopeSpan.Full, true, mEdgeLineVerticalDown));
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeBFTopProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeTFBotProfileCutThrough);
            // The bottom-flange-top set supplies the edge components. It is also passed to
            // AddStandardSquareNotch below.
            mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareBFTopComponents.Width, mNotchSquareBFTopComponents.Height, mNotchSquareBFTopComponents.Radius });
            // The list's type is ValueType, so the two FaceType values and the trailing Side are
            // boxed, and the delegate must read each slot with its own type. The order bottom
            // flange, top flange, side is the same in every call
            // in this file.
            mBuildCopePattern.AddDelegateMatch(new DelegateCopeMatch(DelegateMatch_EdgeIntersectsBothFacesOfAnyInnerPlate), new List<ValueType> { FaceType.BotFlange, FaceType.TopFlange, Side.Left });
            // Patterns that add the inner-plate delegate match pass 0.5 here, and all others pass
            // 0.0. Keep that pairing when adding a block.
            AddStandardSquareNotch(0.5, mNotchSquareBFTopComponents);

            // Same as the full-depth block above except the flange cut-throughs swap ends:
            // bottom-flange-bottom with top-flange-top. The BFBot component set is used
            // throughout.
            mBuildCopePattern = new CopePattern(IDNotchSquareRatholeBotFlangeBot_Full_I, CamViewerStrings.CopeNameCornerNotchSquareFullDepth, mProfilesI, mSidesLeftRight, mCopingAxisFlanges, CopePattern.Flags.None);
            mBuildCopePattern.AddProfilePattern(new ProfilePattern(FaceType.WebFront, CopeSpan.Full, true, mEdgeLineVerticalDown));
            mBuildCopePattern.AddProfilePattern(new ProfilePattern(FaceType.WebRear, CopeSpan.Full, true, mEdgeLineVerticalDown));
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeBFBotProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeTFTopProfileCutThrough);
            mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareBFBotComponents.Width, mNotchSquareBFBotComponents.Height, mNotchSquareBFBotComponents.Radius });
            // Like the block above, this adds the inner-plate delegate, which is why 0.5 is passed
            // on the next line.
            mBuildCopePattern.AddDelegateMatch(new DelegateCopeMatch(DelegateMatch_EdgeIntersectsBothFacesOfAnyInnerPlate), new List<ValueType> { FaceType.BotFlange, FaceType.TopFlange, Side.Left });
            AddStandardSquareNotch(0.5, mNotchSquareBFBotComponents);

            // Partial-depth notches have a single flange as the coping axis. Unlike the full-depth
            // patterns, the flange profile is not a cut-through, and the web is matched only by
            // the paired front and rear cut-throughs.
            mBuildCopePattern = new CopePattern(IDNotchSquareRatholeBotFlangeTop_Partial_I, CamViewerStrings.CopeNameCornerNotchSquarePartialDepth, mProfilesI, mSidesLeftRight, FaceType.BotFlange, CopePattern.Flags.None);
            // The coping axis is the single face FaceType.BotFlange rather than
            // mCopingAxisFlanges. The flange profile is the plain bottom-flange-top pattern, not
            // its cut-through variant.
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeBFTopProfile);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWFBotProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWRTopProfileCutThrough);
            mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareBFTopComponents.Width, mNotchSquareBFTopComponents.Height, mNotchSquareBFTopComponents.Radius });
            // Partial-depth patterns register two edge-component sets, each in Width, Height,
            // Radius order. The flange set comes first and the depth-axis web set second, and the
            // AddPartialDepthSquareNotch call below takes them in the same order.
            mBuildCopePattern.AddEdgeComponents(new string[] { mDepthAxisNotchSquareWFBotComponents.Width, mDepthAxisNotchSquareWFBotComponents.Height, mDepthAxisNotchSquareWFBotComponents.Radius });
            mBuildCopePattern.AddDelegateMatch(new DelegateCopeMatch(DelegateMatch_EdgeIntersectsBothFacesOfAnyInnerPlate), new List<ValueType> { FaceType.BotFlange, FaceType.TopFlange, Side.Left });
            // Every Add* call for this pattern must come before this line. The next statement
            // assigns a new CopePattern to mBuildCopePattern, so anything added after it would
            // configure the next pattern instead.
            AddPartialDepthSquareNotch(0.5, mNotchSquareBFTopComponents, mDepthAxisNotchSquareWFBotComponents);

            // Differs from the block above only in the flange profile and flange component set
            // (bottom-flange-bottom). The web cut-throughs, depth-axis set, delegate match and 0.5
            // argument are unchanged.
            mBuildCopePattern = new CopePattern(IDNotchSquareRatholeBotFlangeBot_Partial_I, CamViewerStrings.CopeNameCornerNotchSquarePartialDepth, mProfilesI, mSidesLeftRight, FaceType.BotFlange, CopePattern.Flags.None);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeBFBotProfile);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWFBotProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWRTopProfileCutThrough);
            mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareBFBotComponents.Width, mNotchSquareBFBotComponents.Height, mNotchSquareBFBotComponents.Radius });
            // The second edge-component set is again the web-front-bottom depth-axis set, shared
            // with the bottom-flange-top partial pattern.
            mBuildCopePattern.AddEdgeComponents(new string[] { mDepthAxisNotchSquareWFBotComponents.Width, mDepthAxisNotchSquareWFBotComponents.Height, mDepthAxisNotchSquareWFBotComponents.Radius });
            mBuildCopePattern.AddDelegateMatch(new DelegateCopeMatch(DelegateMatch_EdgeIntersectsBothFacesOfAnyInnerPlate), new List<ValueType> { FaceType.BotFlange, FaceType.TopFlange, Side.Left });
            AddPartialDepthSquareNotch(0.5, mNotchSquareBFBotComponents, mDepthAxisNotchSquareWFBotComponents);

            // The coping axis moves to FaceType.TopFlange. The web cut-throughs and depth-axis set
            // switch to the front-top and rear-bottom side.
            mBuildCopePattern = new CopePattern(IDNotchSquareRatholeTopFlangeTop_Partial_I, CamViewerStrings.CopeNameCornerNotchSquarePartialDepth, mProfilesI, mSidesLeftRight, FaceType.TopFlange, CopePattern.Flags.None);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeTFTopProfile);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWFTopProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWRBotProfileCutThrough);
            mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareTFTopComponents.Width, mNotchSquareTFTopComponents.Height, mNotchSquareTFTopComponents.Radius });
            // mDepthAxisNotchSquareWFTopComponents matches the web-front-top cut-through added two
            // lines above.
            mBuildCopePattern.AddEdgeComponents(new string[] { mDepthAxisNotchSquareWFTopComponents.Width, mDepthAxisNotchSquareWFTopComponents.Height, mDepthAxisNotchSquareWFTopComponents.Radius });
            mBuildCopePattern.AddDelegateMatch(new DelegateCopeMatch(DelegateMatch_EdgeIntersectsBothFacesOfAnyInnerPlate), new List<ValueType> { FaceType.BotFlange, FaceType.TopFlange, Side.Left });
            AddPartialDepthSquareNotch(0.5, mNotchSquareTFTopComponents, mDepthAxisNotchSquareWFTopComponents);

            // Differs from the block above only in the flange profile and flange component set
            // (top-flange-bottom).
            mBuildCopePattern = new CopePattern(IDNotchSquareRatholeTopFlangeBot_Partial_I, CamViewerStrings.CopeNameCornerNotchSquarePartialDepth, mProfilesI, mSidesLeftRight, FaceType.TopFlange, CopePattern.Flags.None);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeTFBotProfile);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWFTopProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWRBotProfileCutThrough);
            mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareTFBotComponents.Width, mNotchSquareTFBotComponents.Height, mNotchSquareTFBotComponents.Radius });
            mBuildCopePattern.AddEdgeComponents(new string[] { mDepthAxisNotchSquareWFTopComponents.Width, mDepthAxisNotchSquareWFTopComponents.Height, mDepthAxisNotchSquareWFTopComponents.Radius });
            mBuildCopePattern.AddDelegateMatch(new DelegateCopeMatch(DelegateMatch_EdgeIntersectsBothFacesOfAnyInnerPlate), new List<ValueType> { FaceType.BotFlange, FaceType.TopFlange, Side.Left });
            AddPartialDepthSquareNotch(0.5, mNotchSquareTFBotComponents, mDepthAxisNotchSquareWFTopComponents);

            // Flange-only patterns carry a single flange profile pattern, no web cut-throughs and
            // one edge-component set. They use the plain corner-notch display name rather than the
            // partial-depth one.
            mBuildCopePattern = new CopePattern(IDNotchSquareRatholeBotFlangeOnlyTop_I, CamViewerStrings.CopeNameCornerNotchSquare, mProfilesI, mSidesLeftRight, FaceType.BotFlange, CopePattern.Flags.None);
            // This is the same bottom-flange-top profile the partial pattern uses. Here it is not
            // paired with any web cut-through.
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeBFTopProfile);
            mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareBFTopComponents.Width, mNotchSquareBFTopComponents.Height, mNotchSquareBFTopComponents.Radius });
            AddStandardSquareNotch(0.0, mNotchSquareBFTopComponents);

            // Bottom-flange-bottom counterpart of the block above, with the matching BFBot
            // component set.
            mBuildCopePattern = new CopePattern(IDNotchSquareRatholeBotFlangeOnlyBot_I, CamViewerStrings.CopeNameCornerNotchSquare, mProfilesI, mSidesLeftRight, FaceType.BotFlange, CopePattern.Flags.None);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeBFBotProfile);
            mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareBFBotComponents.Width, mNotchSquareBFBotComponents.Height, mNotchSquareBFBotComponents.Radius });
            AddStandardSquareNotch(0.0, mNotchSquareBFBotComponents);

            // The two top-flange-only patterns mirror the two bottom-flange-only ones, with
            // FaceType.TopFlange as coping axis.
            mBuildCopePattern = new CopePattern(IDNotchSquareRatholeTopFlangeOnlyTop_I, CamViewerStrings.CopeNameCornerNotchSquare, mProfilesI, mSidesLeftRight, FaceType.TopFlange, CopePattern.Flags.None);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeTFTopProfile);
            mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareTFTopComponents.Width, mNotchSquareTFTopComponents.Height, mNotchSquareTFTopComponents.Radius });
            AddStandardSquareNotch(0.0, mNotchSquareTFTopComponents);

            mBuildCopePattern = new CopePattern(IDNotchSquareRatholeTopFlangeOnlyBot_I, CamViewerStrings.CopeNameCornerNotchSquare, mProfilesI, mSidesLeftRight, FaceType.TopFlange, CopePattern.Flags.None);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeTFBotProfile);
            mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareTFBotComponents.Width, mNotchSquareTFBotComponents.Height, mNotchSquareTFBotComponents.Radius });
            AddStandardSquareNotch(0.0, mNotchSquareTFBotComponents);

        }
        //---U Profile Only---
        private void Build_SquareNotchRathole_U()
        {
           mBuildCopePattern = new CopePattern(IDNotchSquareRatholeWebFrontTop_U, CamViewerStrings.CopeNameCornerNotchSquare, mProfilesU, mSidesLeftRight, mCopingAxisWeb, CopePattern.Flags.None);
            mBuildCopePattern.AddProfilePattern(new ProfilePattern(FaceType.BotFlange, CopeSpan.Full, false, mEdgeLineVerticalDown));
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWFTopProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWRBotProfileCutThrough);
            mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareWFTopComponents.Width, mNotchSquareWFTopComponents.Height, mNotchSquareWFTopComponents.Radius });
            AddStandardSquareNotch(0.0, mNotchSquareWFTopComponents);

            mBuildCopePattern = new CopePattern(IDNotchSquareRatholeWebFrontBot_U, CamViewerStrings.CopeNameCornerNotchSquare, mProfilesU, mSidesLeftRight, mCopingAxisWeb, CopePattern.Flags.None);
            mBuildCopePattern.AddProfilePattern(new ProfilePattern(FaceType.TopFlange, CopeSpan.Full, false, mEdgeLineVerticalDown));
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWFBotProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWRTopProfileCutThrough);
            mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareWFBotComponents.Width, mNotchSquareWFBotComponents.Height, mNotchSquareWFBotComponents.Radius });
            AddStandardSquareNotch(0.0, mNotchSquareWFBotComponents);

            // U partial-depth patterns use mCopingAxisAll_FlangesFirst as coping axis. They add no
            // inner-plate delegate match, so they pass 0.0.
            mBuildCopePattern = new CopePattern(IDNotchSquareRatholeBotFlangeTop_Partial_U, CamViewerStrings.CopeNameCornerNotchSquarePartialDepth, mProfilesU, mSidesLeftRight, mCopingAxisAll_FlangesFirst, CopePattern.Flags.None);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeBFTopProfile);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWRBotProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWFTopProfileCutThrough);
            mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareBFTopComponents.Width, mNotchSquareBFTopComponents.Height, mNotchSquareBFTopComponents.Radius });
            mBuildCopePattern.AddEdgeComponents(new string[] { mDepthAxisNotchSquareWRBotComponents.Width, mDepthAxisNotchSquareWRBotComponents.Height, mDepthAxisNotchSquareWRBotComponents.Radius });
            AddPartialDepthSquareNotch(0.0, mNotchSquareBFTopComponents, mDepthAxisNotchSquareWRBotComponents);

            // Top-flange-bottom partial: the web pair flips to rear-top and front-bottom, and the
            // depth-axis set flips to web-rear-top.
            mBuildCopePattern = new CopePattern(IDNotchSquareRatholeTopFlangeBot_Partial_U, CamViewerStrings.CopeNameCornerNotchSquarePartialDepth, mProfilesU, mSidesLeftRight, mCopingAxisAll_FlangesFirst, CopePattern.Flags.None);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeTFBotProfile);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWRTopProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWFBotProfileCutThrough);
            mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareTFBotComponents.Width, mNotchSquareTFBotComponents.Height, mNotchSquareTFBotComponents.Radius });
            mBuildCopePattern.AddEdgeComponents(new string[] { mDepthAxisNotchSquareWRTopComponents.Width, mDepthAxisNotchSquareWRTopComponents.Height, mDepthAxisNotchSquareWRTopComponents.Radius });
            AddPartialDepthSquareNotch(0.0, mNotchSquareTFBotComponents, mDepthAxisNotchSquareWRTopComponents);

            mBuildCopePattern = new CopePattern(IDNotchSquareRatholeTopFlangeOnlyTop_U, CamViewerStrings.CopeNameCornerNotchSquare, mProfilesU, mSidesLeftRight, FaceType.TopFlange, CopePattern.Flags.None);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeTFTopProfile);
            mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareTFTopComponents.Width, mNotchSquareTFTopComponents.Height, mNotchSquareTFTopComponents.Radius });
            AddStandardSquareNotch(0.0, mNotchSquareTFTopComponents);

            // Bottom-flange-bottom flange-only pattern. It has one profile pattern and one
            // edge-component set, like the top-flange counterpart above.
            mBuildCopePattern = new CopePattern(IDNotchSquareRatholeBotFlangeOnlyBot_U, CamViewerStrings.CopeNameCornerNotchSquare, mProfilesU, mSidesLeftRight, FaceType.BotFlange, CopePattern.Flags.None);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeBFBotProfile);
            mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareBFBotComponents.Width, mNotchSquareBFBotComponents.Height, mNotchSquareBFBotComponents.Radius });
            AddStandardSquareNotch(0.0, mNotchSquareBFBotComponents);
        }
        //---L Profile Only---
        private void Build_SquareNotchRathole_L()
        {
           // The L web-front-bottom notch requires both the top and bottom flange faces cut over
           // their full span, with the flag set to true.
           mBuildCopePattern = new CopePattern(IDNotchSquareRatholeWebFrontBot_L, CamViewerStrings.CopeNameCornerNotchSquare, mProfilesL, mSidesLeftRight, mCopingAxisWeb, CopePattern.Flags.None);
            mBuildCopePattern.AddProfilePattern(new ProfilePattern(FaceType.TopFlange, CopeSpan.Full, true, mEdgeLineVerticalDown));
            mBuildCopePattern.AddProfilePattern(new ProfilePattern(FaceType.BotFlange, CopeSpan.Full, true, mEdgeLineVerticalDown));
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWFBotProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWRTopProfileCutThrough);
            mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareWFBotComponents.Width, mNotchSquareWFBotComponents.Height, mNotchSquareWFBotComponents.Radius });
            AddStandardSquareNotch(0.0, mNotchSquareWFBotComponents);

            // Unlike the L web-front-bottom pattern above, this one requires no flange profiles
            // and matches on its two web cut-throughs only, like the B patterns.
            mBuildCopePattern = new CopePattern(IDNotchSquareRatholeWebFrontOnlyTop_L, CamViewerStrings.CopeNameCornerNotchSquare, mProfilesL, mSidesLeftRight, mCopingAxisWeb, CopePattern.Flags.None);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWFTopProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWRBotProfileCutThrough);
            mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareWFTopComponents.Width, mNotchSquareWFTopComponents.Height, mNotchSquareWFTopComponents.Radius });
            AddStandardSquareNotch(0.0, mNotchSquareWFTopComponents);

            // L partial-depth matching needs all four cut-throughs: both flange ends and both web
            // ends. The second edge-component set comes from the web-rear-top depth-axis
            // components, in Width, Height, Radius order.
            mBuildCopePattern = new CopePattern(IDNotchSquareRatholeBotFlangeTop_Partial_L, CamViewerStrings.CopeNameCornerNotchSquarePartialDepth, mProfilesL, mSidesLeftRight, mCopingAxisAll_FlangesFirst, CopePattern.Flags.None);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeBFTopProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeTFBotProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWRTopProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWFBotProfileCutThrough);
            mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareBFTopComponents.Width, mNotchSquareBFTopComponents.Height, mNotchSquareBFTopComponents.Radius });
            // U's bottom-flange-top partial uses the web-rear-bottom depth-axis set, but this L
            // pattern uses web-rear-top, matching its own web-rear-top cut-through.
            mBuildCopePattern.AddEdgeComponents(new string[] { mDepthAxisNotchSquareWRTopComponents.Width, mDepthAxisNotchSquareWRTopComponents.Height, mDepthAxisNotchSquareWRTopComponents.Radius });
            // No delegate match was added to this pattern, so 0.0 is passed, as for the U partial
            // patterns.
            AddPartialDepthSquareNotch(0.0, mNotchSquareBFTopComponents, mDepthAxisNotchSquareWRTopComponents);

            // This top-flange notch uses the flanges coping axis and pairs the top-flange-top
            // cut-through with the bottom-flange-bottom cut-through. Its edge components come only
            // from the top-flange-top set.
            mBuildCopePattern = new CopePattern(IDNotchSquareRatholeTopFlangeOnlyTop_L, CamViewerStrings.CopeNameCornerNotchSquare, mProfilesL, mSidesLeftRight, mCopingAxisFlanges, CopePattern.Flags.None);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeTFTopProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeBFBotProfileCutThrough);
            mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareTFTopComponents.Width, mNotchSquareTFTopComponents.Height, mNotchSquareTFTopComponents.Radius });
            // This is the last L pattern registered. AddStandardSquareNotch receives the same
            // top-flange-top set given to AddEdgeComponents above.
            AddStandardSquareNotch(0.0, mNotchSquareTFTopComponents);
        }
        #endregion Functions - Notch Square - Rathole
    }
}
