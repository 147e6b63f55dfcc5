/*
 * Defines the IDs for the centre square rathole notches and builds the full-span profiles they
 * use. It then builds six cope patterns from them. BuildNotchSquareCentreRatholeComponents fills
 * one shared seven-edge list and eight profile fields from it. Build_SquareRatholeCentreNotch
 * reads those fields, so the components method has to run first. Each pattern is assembled in the
 * shared mBuildCopePattern field. It is closed by AddStandardCentreNotch, or by
 * AddPartialDepthCentreNotch for the two partial-depth patterns, which also take a depth-axis
 * component set.
 */
using System;
using System.Collections.Generic;

using TALLENEX.Shared.Utility;

namespace TALLENEX.Applications.Cam
{
    public partial class CopeLibrary
    {
        /// <summary>
        /// Read-only IDs, each returning a fixed literal, and each is the first argument of one
        /// CopePattern built below. The _I and _M suffixes match the mProfilesI and mProfilesM
        /// lists passed beside them. The only top flange ID here is a partial-depth one.
        /// </summary>
        public static string IDNotchCentreRathole_BF_Full_I { get { return "NotchSquareRatholeCentreBotFlange_Full_I"; } }
        public static string IDNotchCentreRathole_WF_Full_I { get { return "NotchSquareRatholeCentreWebFront_Full_I"; } }
        public static string IDNotchCentreRathole_BF_Full_M { get { return "NotchSquareRatholeCentreBotFlange_Full_M"; } }
        public static string IDNotchCentreRathole_WF_Full_M { get { return "NotchSquareRatholeCentreWebFront_Full_M"; } }
        public static string IDNotchCentreRathole_BF_Partial_I { get { return "NotchSquareRatholeCentreBotFlange_Partial_I"; } }
        public static string IDNotchCentreRathole_TF_Partial_I { get { return "NotchSquareRatholeCentreTopFlange_Partial_I"; } }





        /// <summary>
        /// Fills the edge list and the eight full-span profiles. The library builder below reads
        /// four cut-through profiles and the two non-cut flange profiles from these fields.
        /// </summary>
        private void BuildNotchSquareCentreRatholeComponents()
        {
            //  notch square                                                                 
            mNotchSquareRatholeCentrePattern = new List<EdgePattern>(){mEdgeLineVerticalDown, 
                                                                        mEdgeLineHorizRight,
                                                                        mArcEdgeTRQuadrantCWRathole, 
                                                                        mEdgeLineVerticalDown, 
                                                                        mArcEdgeBRQuadrantCWRathole, 
                                                                        mEdgeLineHorizLeft, 
                                                                        mEdgeLineVerticalDown}; 

            //  Optional rounds
            mNotchSquareRatholeCentrePattern[2] = mNotchSquareRatholeCentrePattern[2].CloneAndSetOptional();
            // Index 2 above and index 4 here are the two arcs, so only the corner rounds are made
            // optional. Both replacements come before any profile is built from the list.
            mNotchSquareRatholeCentrePattern[4] = mNotchSquareRatholeCentrePattern[4].CloneAndSetOptional();
   
            //  Define the profiles
            mNotchSquareRatholeCentreBFProfile = new ProfilePattern(FaceType.BotFlange, CopeSpan.Full, false, mNotchSquareRatholeCentrePattern);
            mNotchSquareRatholeCentreTFProfile = new ProfilePattern(FaceType.TopFlange, CopeSpan.Full, false, mNotchSquareRatholeCentrePattern);

            // The cut-through profiles repeat the flange faces with true as the third argument.
            // All eight profiles use CopeSpan.Full and the one shared list.
            mNotchSquareRatholeCentreBFProfileCutThrough = new ProfilePattern(FaceType.BotFlange, CopeSpan.Full, true, mNotchSquareRatholeCentrePattern);
            mNotchSquareRatholeCentreTFProfileCutThrough = new ProfilePattern(FaceType.TopFlange, CopeSpan.Full, true, mNotchSquareRatholeCentrePattern);

            mNotchSquareRatholeCentreWFProfile = new ProfilePattern(FaceType.WebFront, CopeSpan.Full, false, mNotchSquareRatholeCentrePattern);
            mNotchSquareRatholeCentreWRProfile = new ProfilePattern(FaceType.WebRear, CopeSpan.Full, false, mNotchSquareRatholeCentrePattern);

            mNotchSquareRatholeCentreWFProfileCutThrough = new ProfilePattern(FaceType.WebFront, CopeSpan.Full, true, mNotchSquareRatholeCentrePattern);
            mNotchSquareRatholeCentreWRProfileCutThrough = new ProfilePattern(FaceType.WebRear, CopeSpan.Full, true, mNotchSquareRatholeCentrePattern);
        }






        /// <summary>
        /// Hands off to the single builder below.
        /// </summary>
        private void BuildNotchSquareCentreRatholeLibrary()
        {
            Build_SquareRatholeCentreNotch();
        }


        /// <summary>
        /// Builds six patterns, each in the shared mBuildCopePattern field: a new CopePattern, its
        /// profiles, then one closing helper call. The next block overwrites the field, so anything
        /// added to a pattern has to come before that block's closing call.
        /// </summary>
        private void Build_SquareRatholeCentreNotch()
        {
            //  centre notch -  bot flange    
            mBuildCopePattern = new CopePattern(IDNotchCentreRathole_BF_Full_I, CamViewerStrings.CopeNameG1F03FullDepth, 
                                   mProfilesI, mSidesLeftRight, mCopingAxisFlanges, CopePattern.Flags.None);
            mBuildCopePattern.AddProfilePattern(new ProfilePattern(FaceType.WebFront, CopeSpan.Full, true, mEdgeLineVerticalDown));
            mBuildCopePattern.AddProfilePattern(new ProfilePattern(FaceType.WebRear, CopeSpan.Full, true, mEdgeLineVerticalDown));
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeCentreTFProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeCentreBFProfileCutThrough);
            AddStandardCentreNotch(mNotchSquareCentreBFComponents);


            //  centre notch -  bot flange - patial depth
            mBuildCopePattern = new CopePattern(IDNotchCentreRathole_BF_Partial_I, CamViewerStrings.CopeNameG1F03PartialDepth, 
                                   mProfilesI, mSidesLeftRight, FaceType.BotFlange, CopePattern.Flags.None);
            // Partial depth passes FaceType.BotFlange where full depth passes a coping-axis field.
            // It pairs the non-cut bottom flange profile with the web front bottom and web rear
            // top cut-through profiles.
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeCentreBFProfile);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWFBotProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWRTopProfileCutThrough);
            AddPartialDepthCentreNotch(mNotchSquareCentreBFComponents, mDepthAxisNotchSquareWFBotComponents);
            


            //  centre notch -  top flange - patial depth    
            mBuildCopePattern = new CopePattern(IDNotchCentreRathole_TF_Partial_I, CamViewerStrings.CopeNameG1F03PartialDepth, 
                                   mProfilesI, mSidesLeftRight, FaceType.TopFlange, CopePattern.Flags.None);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeCentreTFProfile);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWFTopProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeWRBotProfileCutThrough);
            // Mirrors the bottom flange case: top flange profile, web front top with web rear
            // bottom, and the web front top depth-axis set.
            AddPartialDepthCentreNotch(mNotchSquareCentreTFComponents, mDepthAxisNotchSquareWFTopComponents);


            //  centre notch -  web front centre
            mBuildCopePattern = new CopePattern(IDNotchCentreRathole_WF_Full_I, CamViewerStrings.CopeNameG1F03FullDepth, 
                                   mProfilesI, mSidesLeftRight, mCopingAxisWeb, CopePattern.Flags.None);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeCentreWFProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeCentreWRProfileCutThrough);
            AddStandardCentreNotch(mNotchSquareCentreWFComponents);


            //  Bottom flange
            mBuildCopePattern = new CopePattern(IDNotchCentreRathole_BF_Full_M, CamViewerStrings.CopeNameG1F03FullDepth, 
                                   mProfilesM, mSidesLeftRight, mCopingAxisFlanges, CopePattern.Flags.None);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeCentreTFProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeCentreBFProfileCutThrough);
            AddStandardCentreNotch(mNotchSquareCentreBFComponents);


            // web front centreline cope 
            mBuildCopePattern = new CopePattern(IDNotchCentreRathole_WF_Full_M, CamViewerStrings.CopeNameG1F03FullDepth, 
                                   mProfilesM, mSidesLeftRight, mCopingAxisWeb, CopePattern.Flags.None);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeCentreWFProfileCutThrough);
            mBuildCopePattern.AddProfilePattern(mNotchSquareRatholeCentreWRProfileCutThrough);
            AddStandardCentreNotch(mNotchSquareCentreWFComponents);
        }
    }
}
