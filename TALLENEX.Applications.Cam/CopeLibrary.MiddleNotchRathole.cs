/*
 * Declares the IDs for mid-span square rathole notches and builds the edge lists and profiles
 * behind them. BuildNotchSquareMidRatholeComponents makes a bottom list and a top list, marks
 * their arcs optional, then builds twelve CopeSpan.Mid profile fields from them.
 * BuildNotchSquareMidRatholeLibrary calls one pattern builder per section type named in the ID
 * suffixes.
 */
using System.Collections.Generic;

using TALLENEX.Shared.Utility;

namespace TALLENEX.Applications.Cam
{
    public partial class CopeLibrary
    {
        /// <summary>
        /// Read-only IDs, each returning a fixed literal. The suffixes T, I, U, L and B match the
        /// five builders called by the library method below.
        /// </summary>
        public static string IDMidNotchRatholeFlangeBot_T { get { return "NotchSquareRatholeMiddleFlangeBot_T"; } }     
        public static string IDMidNotchRatholeFlangeTop_T { get { return "NotchSquareRatholeMiddleFlangeTop_T"; } }     
        public static string IDMidNotchRatholeWebBot_T    { get { return "NotchSquareRatholeMiddleWebBot_T"; } }
        public static string IDMidNotchRatholeBotFlangeBot_I { get { return "NotchSquareRatholeMiddleBotFlangeBot_I"; } }   
        public static string IDMidNotchRatholeBotFlangeTop_I { get { return "NotchSquareRatholeMiddleBotFlangeTop_I"; } }   
        public static string IDMidNotchRatholeTopFlangeBot_I { get { return "NotchSquareRatholeMiddleTopFlangeBot_I"; } }   
        public static string IDMidNotchRatholeTopFlangeTop_I { get { return "NotchSquareRatholeMiddleTopFlangeTop_I"; } }
        public static string IDMidNotchRatholeBotFlangeBot_U { get { return "NotchSquareRatholeMiddleBotFlangeBot_U"; } }
        public static string IDMidNotchRatholeTopFlangeBot_U { get { return "NotchSquareRatholeMiddleTopFlangeBot_U"; } }
        public static string IDMidNotchRatholeFlangeBot_L { get { return "NotchSquareRatholeMiddleFlangeBot_L"; } }
        public static string IDMidNotchRatholeWebTop_L    { get { return "NotchSquareRatholeMiddleWebTop_L"; } }       
        public static string IDMidNotchRatholeWebTop_B    { get { return "NotchSquareRatholeMiddleWebTop_B"; } }
        public static string IDMidNotchRatholeWebBot_B { get { return "NotchSquareRatholeMiddleWebBot_B"; } }





        /// <summary>
        /// Builds two five-edge lists and twelve profiles from them. The arcs are made optional
        /// before any profile is built, so every profile gets the lists with the optional entries.
        /// </summary>
        private void BuildNotchSquareMidRatholeComponents()
        {
            //  notch square                                                                 
            mMidNotchSquareRatholeEdgePatternProfileBot = new List<EdgePattern>(){mEdgeLineVerticalUp, 
                                                                                 mArcEdgeTLQuadrantCWRathole, 
                                                                                 mEdgeLineHorizRight, 
                                                                                 mArcEdgeTRQuadrantCWRathole, 
                                                                                 mEdgeLineVerticalDown}; 

            //  Optional rounds
            mMidNotchSquareRatholeEdgePatternProfileBot[1] = mMidNotchSquareRatholeEdgePatternProfileBot[1].CloneAndSetOptional();
            // Indexes 1 and 3 are the two arcs; the horizontal edge between them, the notch floor,
            // stays required. Clones keep the shared edge objects unchanged.
            mMidNotchSquareRatholeEdgePatternProfileBot[3] = mMidNotchSquareRatholeEdgePatternProfileBot[3].CloneAndSetOptional();
   
    

            // The top list mirrors it: down, bottom-left arc, right, bottom-right arc, up, with
            // both arcs anticlockwise. Both lists run left to right along the horizontal edge.
            mMidNotchSquareRatholeEdgePatternProfileTop = new List<EdgePattern>(){mEdgeLineVerticalDown, 
                                                                                  mArcEdgeBLQuadrantACWRathole, 
                                                                                  mEdgeLineHorizRight, 
                                                                                  mArcEdgeBRQuadrantACWRathole, 
                                                                                  mEdgeLineVerticalUp}; 

            //  Optional rounds
            mMidNotchSquareRatholeEdgePatternProfileTop[1] = mMidNotchSquareRatholeEdgePatternProfileTop[1].CloneAndSetOptional();
            // Same optional marking as the bottom list: only the two arcs, at indexes 1 and 3.
            mMidNotchSquareRatholeEdgePatternProfileTop[3] = mMidNotchSquareRatholeEdgePatternProfileTop[3].CloneAndSetOptional();
        
            




            // The list chosen follows the Top or Bot in the field name, not the face. For example,
            // the bottom flange top profile uses the top list, and the top flange bottom profile
            // uses the bottom list.
            mMidNotchSquareRatholeBFBotProfileCutThrough = new ProfilePattern(FaceType.BotFlange, CopeSpan.Mid, true, mMidNotchSquareRatholeEdgePatternProfileBot);
            mMidNotchSquareRatholeTFTopProfileCutThrough = new ProfilePattern(FaceType.TopFlange, CopeSpan.Mid, true, mMidNotchSquareRatholeEdgePatternProfileTop);
            mMidNotchSquareRatholeBFTopProfileCutThrough = new ProfilePattern(FaceType.BotFlange, CopeSpan.Mid, true, mMidNotchSquareRatholeEdgePatternProfileTop);
            mMidNotchSquareRatholeTFBotProfileCutThrough = new ProfilePattern(FaceType.TopFlange, CopeSpan.Mid, true, mMidNotchSquareRatholeEdgePatternProfileBot);

            // Non-cut profiles are built only for the flanges. The four web profiles below are all
            // cut-through, one for each web face and half.
            mMidNotchSquareRatholeBFBotProfile = new ProfilePattern(FaceType.BotFlange, CopeSpan.Mid, false, mMidNotchSquareRatholeEdgePatternProfileBot);
            mMidNotchSquareRatholeTFTopProfile = new ProfilePattern(FaceType.TopFlange, CopeSpan.Mid, false, mMidNotchSquareRatholeEdgePatternProfileTop);
            mMidNotchSquareRatholeBFTopProfile = new ProfilePattern(FaceType.BotFlange, CopeSpan.Mid, false, mMidNotchSquareRatholeEdgePatternProfileTop);
            mMidNotchSquareRatholeTFBotProfile = new ProfilePattern(FaceType.TopFlange, CopeSpan.Mid, false, mMidNotchSquareRatholeEdgePatternProfileBot);

            mMidNotchSquareRatholeWFTopProfileCutThrough = new ProfilePattern(FaceType.WebFront, CopeSpan.Mid, true, mMidNotchSquareRatholeEdgePatternProfileTop);
            mMidNotchSquareRatholeWFBotProfileCutThrough = new ProfilePattern(FaceType.WebFront, CopeSpan.Mid, true, mMidNotchSquareRatholeEdgePatternProfileBot);
            mMidNotchSquareRatholeWRTopProfileCutThrough = new ProfilePattern(FaceType.WebRear, CopeSpan.Mid, true, mMidNotchSquareRatholeEdgePatternProfileTop);
            mMidNotchSquareRatholeWRBotProfileCutThrough = new ProfilePattern(FaceType.WebRear, CopeSpan.Mid, true, mMidNotchSquareRatholeEdgePatternProfileBot);
        }






        /// <summary>
        /// Calls one builder per section suffix, in the order B, L, U, I, T.
        /// </summary>
        private void BuildNotchSquareMidRatholeLibrary()
        {
            Build_SquareMidRatholeNotch_B();
            Build_SquareMidRatholeNotch_L();
            Build_SquareMidRatholeNotch_U();
            Build_SquareMidRatholeNotch_I();
            Build_SquareMidRatholeNotch_T();
        }
    }
}
