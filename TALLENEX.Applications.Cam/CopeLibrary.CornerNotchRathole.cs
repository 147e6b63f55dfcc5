/*
 * Builds the corner square rathole notch cope patterns: eight for T sections and eight for M
 * sections. Each block assembles one pattern in the shared mBuildCopePattern field. It adds
 * profile patterns, then one array of edge component names, read from a component set as Width,
 * Height, Radius. It closes with a helper call that receives the same set. Partial-depth blocks
 * add a second array from a depth-axis set and close with AddPartialDepthSquareNotch, passing both
 * sets in the order the arrays were added. Some T flange blocks also attach the inner plate match
 * test.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using TALLENEX.Shared.Utility;

namespace TALLENEX.Applications.Cam
{
    public partial class CopeLibrary
    {
        /// <summary>
        /// The first helper argument is 0.5 in exactly the four blocks that attach the inner plate
        /// match, and 0 in the other four. The edge component arrays and the sets passed to the
        /// helpers have to be changed together.
        /// </summary>
        private void Build_SquareNotchRathole_T()
        {
            // The web front top block first adds single vertical-edge, cut-through profiles on
            // both flanges. The web front bottom block below adds none.
            mBuildCopePattern = new CopePattern(IDNotchSquareRatholeWebFrontTop_T, CamViewerStrings.CopeNameCornerNotchSquare,
                                                mProfilesT, mSidesLeftRight, mCopingAxisWeb, CopePattern.Flags.None);


            //  web front top        
            mBuildCopePattern.AddProfilePattern(new ProfilePattern(FaceType.BotFlange, CopeSpan.Full, true, mEdgeLineVerticalDown));
            mBuildCopePattern.AddProfilePattern(new ProfilePattern(FaceType.TopFlange, CopeSpan.Full, true, mEdgeLineVerticalDown));
            // The top profile on the web front pairs with the bottom profile on the web rear. The
            // next block swaps this, pairing bottom front with top rear.
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWFTopProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWRBotProfileCutThrough);
            // One array of three names, in Width, Height, Radius order, taken from the same set
            // that goes to AddStandardSquareNotch.
            mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareWFTopComponents.Width, mNotchSquareWFTopComponents.Height, mNotchSquareWFTopComponents.Radius });
            AddStandardSquareNotch(0, mNotchSquareWFTopComponents);


             
            //  web front bot
            mBuildCopePattern = new CopePattern(IDNotchSquareRatholeWebFrontBot_T, CamViewerStrings.CopeNameCornerNotchSquare,
                                   mProfilesT, mSidesLeftRight, mCopingAxisWeb, CopePattern.Flags.None);
            // Only the two web rathole profiles here; no flange profiles.
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWFBotProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWRTopProfileCutThrough);
            mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareWFBotComponents.Width, mNotchSquareWFBotComponents.Height, mNotchSquareWFBotComponents.Radius });    
            AddStandardSquareNotch(0, mNotchSquareWFBotComponents);

      
            //  bot flange top - Full depth!
            mBuildCopePattern = new CopePattern(IDNotchSquareRatholeBotFlangeTop_Full_T, CamViewerStrings.CopeNameCornerNotchSquareFullDepth,
                                    mProfilesT, mSidesLeftRight, mCopingAxisFlanges, CopePattern.Flags.None);
            // Full-depth flange notches add single vertical-edge, cut-through profiles on both web
            // faces. They then pair the bottom flange top profile with the top flange bottom
            // profile.
            mBuildCopePattern.AddProfilePattern(new ProfilePattern(FaceType.WebFront, CopeSpan.Full, true, mEdgeLineVerticalDown));
            mBuildCopePattern.AddProfilePattern(new ProfilePattern(FaceType.WebRear, CopeSpan.Full, true, mEdgeLineVerticalDown));
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeBFTopProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeTFBotProfileCutThrough);
            mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareBFTopComponents.Width, mNotchSquareBFTopComponents.Height, mNotchSquareBFTopComponents.Radius });
            // The extra match test takes its arguments in order: the two flange faces, then the side. The
            // list is untyped (ValueType), so a wrong order or wrong type is not caught at compile
            // time.
            mBuildCopePattern.AddDelegateMatch(new DelegateCopeMatch(DelegateMatch_EdgeIntersectsBothFacesOfAnyInnerPlate),
                                                      new List<ValueType>() { FaceType.BotFlange, FaceType.TopFlange, Side.Left });
            AddStandardSquareNotch(0.5, mNotchSquareBFTopComponents);



            //  bot flange bot  Full Depth!
            mBuildCopePattern = new CopePattern(IDNotchSquareRatholeBotFlangeBot_Full_T, CamViewerStrings.CopeNameCornerNotchSquareFullDepth,
                                   mProfilesT, mSidesLeftRight, mCopingAxisFlanges, CopePattern.Flags.None);
            mBuildCopePattern.AddProfilePattern(new ProfilePattern(FaceType.WebFront, CopeSpan.Full, true, mEdgeLineVerticalDown));
            mBuildCopePattern.AddProfilePattern(new ProfilePattern(FaceType.WebRear, CopeSpan.Full, true, mEdgeLineVerticalDown));
            // Same as the block above, but with bottom flange bottom paired with top flange top
            // and the bottom component set.
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeBFBotProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeTFTopProfileCutThrough);
            mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareBFBotComponents.Width, mNotchSquareBFBotComponents.Height, mNotchSquareBFBotComponents.Radius });
            mBuildCopePattern.AddDelegateMatch(new DelegateCopeMatch(DelegateMatch_EdgeIntersectsBothFacesOfAnyInnerPlate),
                                                      new List<ValueType>() { FaceType.BotFlange, FaceType.TopFlange, Side.Left });
            AddStandardSquareNotch(0.5, mNotchSquareBFBotComponents);  
            
            
            //  bot flange top - partial depth
            mBuildCopePattern = new CopePattern(IDNotchSquareRatholeBotFlangeTop_Partial_T, CamViewerStrings.CopeNameCornerNotchSquarePartialDepth,
                                   mProfilesT, mSidesLeftRight, mCopingAxisFlanges, CopePattern.Flags.None);
            // Partial depth drops the single-edge web profiles and adds the web front top and web
            // rear bottom rathole profiles after the flange pair.
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeBFTopProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeTFBotProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWFTopProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWRBotProfileCutThrough);
            mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareBFTopComponents.Width, mNotchSquareBFTopComponents.Height, mNotchSquareBFTopComponents.Radius });
            // The depth-axis array follows the flange array, the same order as the two sets passed
            // to AddPartialDepthSquareNotch.
            mBuildCopePattern.AddEdgeComponents(new string[] { mDepthAxisNotchSquareWFTopComponents.Width, mDepthAxisNotchSquareWFTopComponents.Height, mDepthAxisNotchSquareWFTopComponents.Radius });
            mBuildCopePattern.AddDelegateMatch(new DelegateCopeMatch(DelegateMatch_EdgeIntersectsBothFacesOfAnyInnerPlate),
                                                      new List<ValueType>() { FaceType.BotFlange, FaceType.TopFlange, Side.Left });
            AddPartialDepthSquareNotch(0.5, mNotchSquareBFTopComponents, mDepthAxisNotchSquareWFTopComponents);
            
                  

             //  bot flange bot  - partial depth
            mBuildCopePattern = new CopePattern(IDNotchSquareRatholeBotFlangeBot_Partial_T, CamViewerStrings.CopeNameCornerNotchSquarePartialDepth,
                                   mProfilesT, mSidesLeftRight, mCopingAxisFlanges, CopePattern.Flags.None);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeBFBotProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeTFTopProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWFTopProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWRBotProfileCutThrough);
            mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareBFBotComponents.Width, mNotchSquareBFBotComponents.Height, mNotchSquareBFBotComponents.Radius });
            mBuildCopePattern.AddEdgeComponents(new string[] { mDepthAxisNotchSquareWFTopComponents.Width, mDepthAxisNotchSquareWFTopComponents.Height, mDepthAxisNotchSquareWFTopComponents.Radius });
            mBuildCopePattern.AddDelegateMatch(new DelegateCopeMatch(DelegateMatch_EdgeIntersectsBothFacesOfAnyInnerPlate),
                                                      new List<ValueType>() { FaceType.BotFlange, FaceType.TopFlange, Side.Left });
            AddPartialDepthSquareNotch(0.5, mNotchSquareBFBotComponents, mDepthAxisNotchSquareWFTopComponents);


            //  OnlyBotFlange Top
            mBuildCopePattern = new CopePattern(IDNotchSquareRatholeBotFlangeOnlyTop_T, CamViewerStrings.CopeNameCornerNotchSquare,
                                    mProfilesT, mSidesLeftRight, mCopingAxisFlanges, CopePattern.Flags.None);
            // The two Only blocks keep the flange pair of the full-depth blocks. They add no web
            // profiles and no inner plate match, pass 0 to the helper, and use the plain corner
            // notch name.
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeBFTopProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeTFBotProfileCutThrough);
            mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareBFTopComponents.Width, mNotchSquareBFTopComponents.Height, mNotchSquareBFTopComponents.Radius });
            AddStandardSquareNotch(0, mNotchSquareBFTopComponents);


            //  OnlyBotFlange Bot
            mBuildCopePattern = new CopePattern(IDNotchSquareRatholeBotFlangeOnlyBot_T, CamViewerStrings.CopeNameCornerNotchSquare,
                                    mProfilesT, mSidesLeftRight, mCopingAxisFlanges, CopePattern.Flags.None);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeBFBotProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeTFTopProfileCutThrough);
            mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareBFBotComponents.Width, mNotchSquareBFBotComponents.Height, mNotchSquareBFBotComponents.Radius });
            AddStandardSquareNotch(0, mNotchSquareBFBotComponents);  

    }



        /// <summary>
        /// Builds eight M-section patterns. None attaches an inner plate match, and every helper
        /// call passes 0.
        /// </summary>
        private void Build_SquareNotchRathole_M()
        {

            //  bot flange top - Full depth!
            mBuildCopePattern = new CopePattern(IDNotchSquareRatholeBotFlangeTop_Full_M, CamViewerStrings.CopeNameCornerNotchSquareFullDepth,
                                    mProfilesM, mSidesLeftRight, mCopingAxisFlanges, CopePattern.Flags.None);
            // M full-depth blocks add a single vertical-edge profile with false as the third
            // argument, on one face only. That face is the web front for bottom flange top, web
            // rear for bottom flange bottom, top flange for web front top, and bottom flange for
            // web front bottom.
            mBuildCopePattern.AddProfilePattern(new ProfilePattern(FaceType.WebFront, CopeSpan.Full, false, mEdgeLineVerticalDown));
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeBFTopProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeTFBotProfileCutThrough);
            mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareBFTopComponents.Width, mNotchSquareBFTopComponents.Height, mNotchSquareBFTopComponents.Radius });
            AddStandardSquareNotch(0, mNotchSquareBFTopComponents);



            //  bot flange bot  Full Depth!
            mBuildCopePattern = new CopePattern(IDNotchSquareRatholeBotFlangeBot_Full_M, CamViewerStrings.CopeNameCornerNotchSquareFullDepth,
                                   mProfilesM, mSidesLeftRight, mCopingAxisFlanges, CopePattern.Flags.None);
            mBuildCopePattern.AddProfilePattern(new ProfilePattern(FaceType.WebRear, CopeSpan.Full, false, mEdgeLineVerticalDown));
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeBFBotProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeTFTopProfileCutThrough);
            mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareBFBotComponents.Width, mNotchSquareBFBotComponents.Height, mNotchSquareBFBotComponents.Radius });
            AddStandardSquareNotch(0, mNotchSquareBFBotComponents);

             
            //  web front top - full depth
            mBuildCopePattern = new CopePattern(IDNotchSquareRatholeWebFrontTop_Full_M, CamViewerStrings.CopeNameCornerNotchSquareFullDepth,
                                   mProfilesM, mSidesLeftRight, mCopingAxisWeb, CopePattern.Flags.None);
            mBuildCopePattern.AddProfilePattern(new ProfilePattern(FaceType.TopFlange, CopeSpan.Full, false, mEdgeLineVerticalDown));
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWFTopProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWRBotProfileCutThrough);
            mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareWFTopComponents.Width, mNotchSquareWFTopComponents.Height, mNotchSquareWFTopComponents.Radius });      
            AddStandardSquareNotch(0, mNotchSquareWFTopComponents);            
            
            
            //  web front bot - full depth
            mBuildCopePattern = new CopePattern(IDNotchSquareRatholeWebFrontBot_Full_M, CamViewerStrings.CopeNameCornerNotchSquareFullDepth,
                                   mProfilesM, mSidesLeftRight, mCopingAxisWeb, CopePattern.Flags.None);
            mBuildCopePattern.AddProfilePattern(new ProfilePattern(FaceType.BotFlange, CopeSpan.Full, false, mEdgeLineVerticalDown));
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWFBotProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWRTopProfileCutThrough);
            mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareWFBotComponents.Width, mNotchSquareWFBotComponents.Height, mNotchSquareWFBotComponents.Radius });     
            AddStandardSquareNotch(0, mNotchSquareWFBotComponents);      
            
            
            //  bot flange top - Partial depth!
            mBuildCopePattern = new CopePattern(IDNotchSquareRatholeBotFlangeTop_Partial_M, CamViewerStrings.CopeNameCornerNotchSquarePartialDepth,
                                    mProfilesM, mSidesLeftRight, mCopingAxisBotFlangeAndWebFront, CopePattern.Flags.None);
            // Partial depth uses the non-cut profiles, and each coping-axis field names the two
            // faces whose profiles follow. Here that is bottom flange top with web front bottom.
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeBFTopProfile);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWFBotProfile);
            mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareBFTopComponents.Width, mNotchSquareBFTopComponents.Height, mNotchSquareBFTopComponents.Radius });
            // The depth-axis set matches the web profile's face and half, here web front bottom.
            // The blocks below keep this pairing.
            mBuildCopePattern.AddEdgeComponents(new string[] { mDepthAxisNotchSquareWFBotComponents.Width, mDepthAxisNotchSquareWFBotComponents.Height, mDepthAxisNotchSquareWFBotComponents.Radius });
            AddPartialDepthSquareNotch(0, mNotchSquareBFTopComponents, mDepthAxisNotchSquareWFBotComponents);



            //  bot flange bot  Partial Depth!
            mBuildCopePattern = new CopePattern(IDNotchSquareRatholeBotFlangeBot_Partial_M, CamViewerStrings.CopeNameCornerNotchSquarePartialDepth,
                                   mProfilesM, mSidesLeftRight, mCopingAxisBotFlangeAndWebRear, CopePattern.Flags.None);
            // Bottom flange bottom pairs with web rear top and the web rear top depth-axis set.
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeBFBotProfile);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWRTopProfile);
            mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareBFBotComponents.Width, mNotchSquareBFBotComponents.Height, mNotchSquareBFBotComponents.Radius });
            mBuildCopePattern.AddEdgeComponents(new string[] { mDepthAxisNotchSquareWRTopComponents.Width, mDepthAxisNotchSquareWRTopComponents.Height, mDepthAxisNotchSquareWRTopComponents.Radius });
            AddPartialDepthSquareNotch(0, mNotchSquareBFBotComponents, mDepthAxisNotchSquareWRTopComponents);

      
            
            // top flange top partial depth
            mBuildCopePattern = new CopePattern(IDNotchSquareRatholeTopFlangeTop_Partial_M, CamViewerStrings.CopeNameCornerNotchSquarePartialDepth,
                                    mProfilesM, mSidesLeftRight, mCopingAxisTopFlangeAndWebRear, CopePattern.Flags.None);
            // Top flange top pairs with web rear bottom and the web rear bottom depth-axis set.
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeTFTopProfile);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWRBotProfile);
            mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareTFTopComponents.Width, mNotchSquareTFTopComponents.Height, mNotchSquareTFTopComponents.Radius });
            mBuildCopePattern.AddEdgeComponents(new string[] { mDepthAxisNotchSquareWRBotComponents.Width, mDepthAxisNotchSquareWRBotComponents.Height, mDepthAxisNotchSquareWRBotComponents.Radius });
            AddPartialDepthSquareNotch(0, mNotchSquareTFTopComponents, mDepthAxisNotchSquareWRBotComponents);



            //  TopFlangeBot - Partial
            mBuildCopePattern = new CopePattern(IDNotchSquareRatholeTopFlangeBot_Partial_M, CamViewerStrings.CopeNameCornerNotchSquarePartialDepth,
                                   mProfilesM, mSidesLeftRight, mCopingAxisTopFlangeAndWebFront, CopePattern.Flags.None);
            // Top flange bottom pairs with web front top and the web front top depth-axis set.
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeTFBotProfile);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWFTopProfile);
            mBuildCopePattern.AddEdgeComponents(new string[] { mNotchSquareTFBotComponents.Width, mNotchSquareTFBotComponents.Height, mNotchSquareTFBotComponents.Radius });
            mBuildCopePattern.AddEdgeComponents(new string[] { mDepthAxisNotchSquareWFTopComponents.Width, mDepthAxisNotchSquareWFTopComponents.Height, mDepthAxisNotchSquareWFTopComponents.Radius });
            AddPartialDepthSquareNotch(0, mNotchSquareTFBotComponents, mDepthAxisNotchSquareWFTopComponents); 
        }

    }
}
