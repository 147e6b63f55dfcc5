/*
 * Builds the square corner-notch entries of the cope library for the profile sets mProfilesI,
 * mProfilesU, mProfilesL and mProfilesT, with one parameterless builder for each set. Every block
 * follows the same sequence. It assigns a new CopePattern to the shared mBuildCopePattern field,
 * attaches face profile patterns and registers Width, Height and Radius edge component names. It
 * may then attach an inner-plate delegate match, and finally calls AddStandardSquareNotch or
 * AddPartialDepthSquareNotch with the same component sets it registered. The profile and component
 * fields are only read here, never assigned, and many of them are reused by several patterns.
 */
using System;
using System.Collections.Generic;
using System.Linq;

//  the repertoire of beam copings available from within StruCam:
namespace TALLENEX.Applications.Cam
{
  public partial class CopeLibrary
  {
    private void Build_SquareNotch_I()
    {
      //  create grouping of cope patterns around web notch:
      mBuildCopePattern =
        new CopePattern(IDNotchSquareWebFrontTop_I, CamViewerStrings.CopeNameCornerNotchSquare, mProfilesI,
          mSidesLeftRight, mCopingAxisWeb, CopePattern.Flags.None);
      // The web-front-top notch gets an inline full-span profile on the top flange, built here
      // rather than taken from a field. Its third argument is false, as in the two U web blocks,
      // while the inline profiles of the full-depth, L and T blocks pass true.
      mBuildCopePattern.AddProfilePattern(new ProfilePattern(FaceType.TopFlange, CopeSpan.Full, false,
        mEdgeLineVerticalDown));
      // Cut-through profiles always come in front/rear or bottom/top pairs with opposite ends.
      // Web-front-top goes with web-rear-bottom, web-front-bottom with web-rear-top,
      // bottom-flange-top with top-flange-bottom, and bottom-flange-bottom with top-flange-top.
      // Every block in this file keeps that pairing.
      mBuildCopePattern.AddProfilePattern(mNotchSquareWFTopProfileCutThrough);
      mBuildCopePattern.AddProfilePattern(mNotchSquareWRBotProfileCutThrough);
      // The three names are registered in Width, Height, Radius order from the same component
      // object that is later passed to AddStandardSquareNotch. That keeps the pattern's edge names
      // and the notch added for it tied to one component set, so change both together.
      mBuildCopePattern.AddEdgeComponents(new string[]
      {
        mNotchSquareWFTopComponents.Width, mNotchSquareWFTopComponents.Height,
        mNotchSquareWFTopComponents.Radius
      });
      // Every block in this file without a delegate match passes 0.0 here. A value of 0.5 appears
      // only alongside DelegateMatch_EdgeIntersectsBothFacesOfAnyInnerPlate, and always does so.
      // Keep that correspondence when moving a block from one group to the other.
      AddStandardSquareNotch(0.0, mNotchSquareWFTopComponents);
      // Reassigning mBuildCopePattern ends work on the previous pattern, because every later
      // AddProfilePattern, AddEdgeComponents and AddDelegateMatch call goes to the new object.
      // Each block's calls must therefore stay between its own assignment and the next one. This
      // bottom variant swaps the inline flange to the bottom flange and reverses the web
      // cut-through pair.
      mBuildCopePattern =
        new CopePattern(IDNotchSquareWebFrontBot_I, CamViewerStrings.CopeNameCornerNotchSquare, mProfilesI,
          mSidesLeftRight, mCopingAxisWeb, CopePattern.Flags.None);
      mBuildCopePattern.AddProfilePattern(new ProfilePattern(FaceType.BotFlange, CopeSpan.Full, false,
        mEdgeLineVerticalDown));
      mBuildCopePattern.AddProfilePattern(mNotchSquareWFBotProfileCutThrough);
      mBuildCopePattern.AddProfilePattern(mNotchSquareWRTopProfileCutThrough);
      mBuildCopePattern.AddEdgeComponents(new string[]
      {
        mNotchSquareWFBotComponents.Width, mNotchSquareWFBotComponents.Height,
        mNotchSquareWFBotComponents.Radius
      });
      AddStandardSquareNotch(0.0, mNotchSquareWFBotComponents);
      mBuildCopePattern =
        new CopePattern(IDNotchSquareBotFlangeTop_Full_I, CamViewerStrings.CopeNameCornerNotchSquareFullDepth,
          mProfilesI, mSidesLeftRight, mCopingAxisFlanges, CopePattern.Flags.None);
      // Full-depth flange notches attach full-span profiles to both web faces, with true as the
      // third argument, before adding the flange cut-through pair. They use mCopingAxisFlanges
      // where the web notches use mCopingAxisWeb.
      mBuildCopePattern.AddProfilePattern(new ProfilePattern(FaceType.WebFront, CopeSpan.Full, true,
        mEdgeLineVerticalDown));
      mBuildCopePattern.AddProfilePattern(new ProfilePattern(FaceType.WebRear, CopeSpan.Full, true,
        mEdgeLineVerticalDown));
      mBuildCopePattern.AddProfilePattern(mNotchSquareBFTopProfileCutThrough);
      mBuildCopePattern.AddProfilePattern(mNotchSquareTFBotProfileCutThrough);
      mBuildCopePattern.AddEdgeComponents(new string[]
      {
        mNotchSquareBFTopComponents.Width, mNotchSquareBFTopComponents.Height,
        mNotchSquareBFTopComponents.Radius
      });
      // Each call builds a fresh List<ValueType>, so the two FaceType values and Side.Left are
      // boxed into a list that belongs to this pattern alone. Every delegate match in this file
      // uses this same delegate with these three values in this order.
      mBuildCopePattern.AddDelegateMatch(DelegateMatch_EdgeIntersectsBothFacesOfAnyInnerPlate,
        new List<ValueType> {FaceType.BotFlange, FaceType.TopFlange, Side.Left});
      // Full-depth patterns register only one component set, so they go through
      // AddStandardSquareNotch. They still pass 0.5, as the partial-depth blocks that share the
      // delegate match do.
      AddStandardSquareNotch(0.5, mNotchSquareBFTopComponents);
      mBuildCopePattern =
        new CopePattern(IDNotchSquareBotFlangeBot_Full_I, CamViewerStrings.CopeNameCornerNotchSquareFullDepth,
          mProfilesI, mSidesLeftRight, mCopingAxisFlanges, CopePattern.Flags.None);
      mBuildCopePattern.AddProfilePattern(new ProfilePattern(FaceType.WebFront, CopeSpan.Full, true,
        mEdgeLineVerticalDown));
      mBuildCopePattern.AddProfilePattern(new ProfilePattern(FaceType.WebRear, CopeSpan.Full, true,
        mEdgeLineVerticalDown));
      mBuildCopePattern.AddProfilePattern(mNotchSquareBFBotProfileCutThrough);
      mBuildCopePattern.AddProfilePattern(mNotchSquareTFTopProfileCutThrough);
      mBuildCopePattern.AddEdgeComponents(new string[]
      {
        mNotchSquareBFBotComponents.Width, mNotchSquareBFBotComponents.Height,
        mNotchSquareBFBotComponents.Radius
      });
      mBuildCopePattern.AddDelegateMatch(DelegateMatch_EdgeIntersectsBothFacesOfAnyInnerPlate,
        new List<ValueType> {FaceType.BotFlange, FaceType.TopFlange, Side.Left});
      AddStandardSquareNotch(0.5, mNotchSquareBFBotComponents);
      //  create grouping of cope patterns around bottom flange notch:
      mBuildCopePattern =
        new CopePattern(IDNotchSquareBotFlangeTop_Partial_I, CamViewerStrings.CopeNameCornerNotchSquarePartialDepth,
          mProfilesI, mSidesLeftRight, FaceType.BotFlange, CopePattern.Flags.None);
      mBuildCopePattern.AddProfilePattern(mNotchSquareBFTopProfile);
      mBuildCopePattern.AddProfilePattern(mNotchSquareWFBotProfileCutThrough);
      mBuildCopePattern.AddProfilePattern(mNotchSquareWRTopProfileCutThrough);
      mBuildCopePattern.AddEdgeComponents(new string[]
      {
        mNotchSquareBFTopComponents.Width, mNotchSquareBFTopComponents.Height,
        mNotchSquareBFTopComponents.Radius
      });
      // A second group of three names follows the first, giving six edge component names in
      // flange-then-depth order. The depth group names the same web face and end as one of this
      // block's cut-through profiles, which here is web-front-bottom.
      mBuildCopePattern.AddEdgeComponents(new string[]
      {
        mDepthAxisNotchSquareWFBotComponents.Width, mDepthAxisNotchSquareWFBotComponents.Height,
        mDepthAxisNotchSquareWFBotComponents.Radius
      });
      mBuildCopePattern.AddDelegateMatch(DelegateMatch_EdgeIntersectsBothFacesOfAnyInnerPlate,
        new List<ValueType> {FaceType.BotFlange, FaceType.TopFlange, Side.Left});
      // Example: this call passes mNotchSquareBFTopComponents first and
      // mDepthAxisNotchSquareWFBotComponents second. That matches the order their names were
      // registered by the two AddEdgeComponents calls above, and every partial-depth call in this
      // file keeps that order.
      AddPartialDepthSquareNotch(0.5, mNotchSquareBFTopComponents, mDepthAxisNotchSquareWFBotComponents);
      // The bottom-start variant differs from the top-start one only in its ID, flange profile and
      // flange component set. The web cut-through pair, depth components and delegate match are
      // identical.
      mBuildCopePattern =
        new CopePattern(IDNotchSquareBotFlangeBot_Partial_I, CamViewerStrings.CopeNameCornerNotchSquarePartialDepth,
          mProfilesI, mSidesLeftRight, FaceType.BotFlange, CopePattern.Flags.None);
      mBuildCopePattern.AddProfilePattern(mNotchSquareBFBotProfile);
      mBuildCopePattern.AddProfilePattern(mNotchSquareWFBotProfileCutThrough);
      mBuildCopePattern.AddProfilePattern(mNotchSquareWRTopProfileCutThrough);
      mBuildCopePattern.AddEdgeComponents(new string[]
      {
        mNotchSquareBFBotComponents.Width, mNotchSquareBFBotComponents.Height,
        mNotchSquareBFBotComponents.Radius
      });
      mBuildCopePattern.AddEdgeComponents(new string[]
      {
        mDepthAxisNotchSquareWFBotComponents.Width, mDepthAxisNotchSquareWFBotComponents.Height,
        mDepthAxisNotchSquareWFBotComponents.Radius
      });
      mBuildCopePattern.AddDelegateMatch(DelegateMatch_EdgeIntersectsBothFacesOfAnyInnerPlate,
        new List<ValueType> {FaceType.BotFlange, FaceType.TopFlange, Side.Left});
      AddPartialDepthSquareNotch(0.5, mNotchSquareBFBotComponents, mDepthAxisNotchSquareWFBotComponents);
      //  create grouping of cope patterns around top flange notch:
      mBuildCopePattern =
        new CopePattern(IDNotchSquareTopFlangeTop_Partial_I, CamViewerStrings.CopeNameCornerNotchSquarePartialDepth,
          mProfilesI, mSidesLeftRight, FaceType.TopFlange, CopePattern.Flags.None);
      // The top-flange partial patterns mirror the bottom-flange ones. They use the
      // web-front-top/web-rear-bottom pair and mDepthAxisNotchSquareWFTopComponents where the
      // bottom-flange group uses web-front-bottom.
      mBuildCopePattern.AddProfilePattern(mNotchSquareTFTopProfile);
      mBuildCopePattern.AddProfilePattern(mNotchSquareWFTopProfileCutThrough);
      mBuildCopePattern.AddProfilePattern(mNotchSquareWRBotProfileCutThrough);
      mBuildCopePattern.AddEdgeComponents(new string[]
      {
        mNotchSquareTFTopComponents.Width, mNotchSquareTFTopComponents.Height,
        mNotchSquareTFTopComponents.Radius
      });
      mBuildCopePattern.AddEdgeComponents(new string[]
      {
        mDepthAxisNotchSquareWFTopComponents.Width, mDepthAxisNotchSquareWFTopComponents.Height,
        mDepthAxisNotchSquareWFTopComponents.Radius
      });
      mBuildCopePattern.AddDelegateMatch(DelegateMatch_EdgeIntersectsBothFacesOfAnyInnerPlate,
        new List<ValueType> {FaceType.BotFlange, FaceType.TopFlange, Side.Left});
      AddPartialDepthSquareNotch(0.5, mNotchSquareTFTopComponents, mDepthAxisNotchSquareWFTopComponents);
      mBuildCopePattern =
        new CopePattern(IDNotchSquareTopFlangeBot_Partial_I, CamViewerStrings.CopeNameCornerNotchSquarePartialDepth,
          mProfilesI, mSidesLeftRight, FaceType.TopFlange, CopePattern.Flags.None);
      mBuildCopePattern.AddProfilePattern(mNotchSquareTFBotProfile);
      mBuildCopePattern.AddProfilePattern(mNotchSquareWFTopProfileCutThrough);
      mBuildCopePattern.AddProfilePattern(mNotchSquareWRBotProfileCutThrough);
      mBuildCopePattern.AddEdgeComponents(new string[]
      {
        mNotchSquareTFBotComponents.Width, mNotchSquareTFBotComponents.Height,
        mNotchSquareTFBotComponents.Radius
      });
      mBuildCopePattern.AddEdgeComponents(new string[]
      {
        mDepthAxisNotchSquareWFTopComponents.Width, mDepthAxisNotchSquareWFTopComponents.Height,
        mDepthAxisNotchSquareWFTopComponents.Radius
      });
      mBuildCopePattern.AddDelegateMatch(DelegateMatch_EdgeIntersectsBothFacesOfAnyInnerPlate,
        new List<ValueType> {FaceType.BotFlange, FaceType.TopFlange, Side.Left});
      AddPartialDepthSquareNotch(0.5, mNotchSquareTFBotComponents, mDepthAxisNotchSquareWFTopComponents);
      //  create cope patterns for rectangular notch near bottom flange, starting from the top
      mBuildCopePattern =
        new CopePattern(IDNotchSquareBotFlangeOnlyTop_I, CamViewerStrings.CopeNameCornerNotchSquare, mProfilesI,
          mSidesLeftRight, FaceType.BotFlange, CopePattern.Flags.None);
      // Flange-only notches carry a single plain profile and a single component set, with no web
      // cut-through and no delegate match. Their coping axis is the flange face.
      mBuildCopePattern.AddProfilePattern(mNotchSquareBFTopProfile);
      mBuildCopePattern.AddEdgeComponents(new string[]
      {
        mNotchSquareBFTopComponents.Width, mNotchSquareBFTopComponents.Height,
        mNotchSquareBFTopComponents.Radius
      });
      AddStandardSquareNotch(0.0, mNotchSquareBFTopComponents);
      //  create cope patterns for rectangular notch near bottom flange, starting from the bottom
      mBuildCopePattern =
        new CopePattern(IDNotchSquareBotFlangeOnlyBot_I, CamViewerStrings.CopeNameCornerNotchSquare, mProfilesI,
          mSidesLeftRight, FaceType.BotFlange, CopePattern.Flags.None);
      mBuildCopePattern.AddProfilePattern(mNotchSquareBFBotProfile);
      mBuildCopePattern.AddEdgeComponents(new string[]
      {
        mNotchSquareBFBotComponents.Width, mNotchSquareBFBotComponents.Height,
        mNotchSquareBFBotComponents.Radius
      });
      AddStandardSquareNotch(0.0, mNotchSquareBFBotComponents);
      //  create cope patterns for rectangular notch near top flange, starting from the top,
      mBuildCopePattern =
        new CopePattern(IDNotchSquareTopFlangeOnlyTop_I, CamViewerStrings.CopeNameCornerNotchSquare, mProfilesI,
          mSidesLeftRight, FaceType.TopFlange, CopePattern.Flags.None);
      mBuildCopePattern.AddProfilePattern(mNotchSquareTFTopProfile);
      mBuildCopePattern.AddEdgeComponents(new string[]
      {
        mNotchSquareTFTopComponents.Width, mNotchSquareTFTopComponents.Height,
        mNotchSquareTFTopComponents.Radius
      });
      AddStandardSquareNotch(0.0, mNotchSquareTFTopComponents);
      //  create cope patterns for rectangular notch near top flange, starting from the bottom,
      mBuildCopePattern =
        new CopePattern(IDNotchSquareTopFlangeOnlyBot_I, CamViewerStrings.CopeNameCornerNotchSquare, mProfilesI,
          mSidesLeftRight, FaceType.TopFlange, CopePattern.Flags.None);
      mBuildCopePattern.AddProfilePattern(mNotchSquareTFBotProfile);
      mBuildCopePattern.AddEdgeComponents(new string[]
      {
        mNotchSquareTFBotComponents.Width, mNotchSquareTFBotComponents.Height,
        mNotchSquareTFBotComponents.Radius
      });
      AddStandardSquareNotch(0.0, mNotchSquareTFBotComponents);
    } //  end of Build_SquareNotch_I:

    /// <summary>
    /// Registers six patterns for the U profile set: two web notches, two partial-depth flange
    /// notches and one flange-only notch per flange. None of them adds a delegate match, and every
    /// Add call passes 0.0.
    /// </summary>
    private void Build_SquareNotch_U()
    {
      //  create grouping of cope patterns around web notch:
      mBuildCopePattern =
        new CopePattern(IDNotchSquareWebFrontTop_U, CamViewerStrings.CopeNameCornerNotchSquare, mProfilesU,
          mSidesLeftRight, mCopingAxisWeb, CopePattern.Flags.None);
      mBuildCopePattern.AddProfilePattern(new ProfilePattern(FaceType.BotFlange, CopeSpan.Full, false,
        mEdgeLineVerticalDown));
      mBuildCopePattern.AddProfilePattern(mNotchSquareWFTopProfileCutThrough);
      mBuildCopePattern.AddProfilePattern(mNotchSquareWRBotProfileCutThrough);
      mBuildCopePattern.AddEdgeComponents(new string[]
      {
        mNotchSquareWFTopComponents.Width, mNotchSquareWFTopComponents.Height,
        mNotchSquareWFTopComponents.Radius
      });
      AddStandardSquareNotch(0.0, mNotchSquareWFTopComponents);
      mBuildCopePattern =
        new CopePattern(IDNotchSquareWebFrontBot_U, CamViewerStrings.CopeNameCornerNotchSquare, mProfilesU,
          mSidesLeftRight, mCopingAxisWeb, CopePattern.Flags.None);
      mBuildCopePattern.AddProfilePattern(new ProfilePattern(FaceType.TopFlange, CopeSpan.Full, false,
        mEdgeLineVerticalDown));
      mBuildCopePattern.AddProfilePattern(mNotchSquareWFBotProfileCutThrough);
      mBuildCopePattern.AddProfilePattern(mNotchSquareWRTopProfileCutThrough);
      mBuildCopePattern.AddEdgeComponents(new string[]
      {
        mNotchSquareWFBotComponents.Width, mNotchSquareWFBotComponents.Height,
        mNotchSquareWFBotComponents.Radius
      });
      AddStandardSquareNotch(0.0, mNotchSquareWFBotComponents);
      //  create grouping of cope patterns around bottom flange notch:
      mBuildCopePattern =
        new CopePattern(IDNotchSquareBotFlangeTop_Partial_U, CamViewerStrings.CopeNameCornerNotchSquarePartialDepth,
          mProfilesU, mSidesLeftRight, mCopingAxisAll_FlangesFirst, CopePattern.Flags.None);
      // U partial-depth patterns use mCopingAxisAll_FlangesFirst and take their depth set from a
      // web-rear face. Here web-rear-bottom matches the first of the two cut-throughs, which is
      // added before the front one.
      mBuildCopePattern.AddProfilePattern(mNotchSquareBFTopProfile);
      mBuildCopePattern.AddProfilePattern(mNotchSquareWRBotProfileCutThrough);
      mBuildCopePattern.AddProfilePattern(mNotchSquareWFTopProfileCutThrough);
      mBuildCopePattern.AddEdgeComponents(new string[]
      {
        mNotchSquareBFTopComponents.Width, mNotchSquareBFTopComponents.Height,
        mNotchSquareBFTopComponents.Radius
      });
      mBuildCopePattern.AddEdgeComponents(new string[]
      {
        mDepthAxisNotchSquareWRBotComponents.Width, mDepthAxisNotchSquareWRBotComponents.Height,
        mDepthAxisNotchSquareWRBotComponents.Radius
      });
      // Even without a delegate match, the partial-depth call takes both component sets, flange
      // first and then depth, in the order the AddEdgeComponents calls above registered their
      // names.
      AddPartialDepthSquareNotch(0.0, mNotchSquareBFTopComponents, mDepthAxisNotchSquareWRBotComponents);
      //  create grouping of cope patterns around top flange notch:
      mBuildCopePattern =
        new CopePattern(IDNotchSquareTopFlangeBot_Partial_U, CamViewerStrings.CopeNameCornerNotchSquarePartialDepth,
          mProfilesU, mSidesLeftRight, mCopingAxisAll_FlangesFirst, CopePattern.Flags.None);
      // The top-flange partial pattern mirrors the bottom one. It uses the bottom-start flange
      // profile, adds web-rear-top before web-front-bottom, and takes
      // mDepthAxisNotchSquareWRTopComponents as its depth set.
      mBuildCopePattern.AddProfilePattern(mNotchSquareTFBotProfile);
      mBuildCopePattern.AddProfilePattern(mNotchSquareWRTopProfileCutThrough);
      mBuildCopePattern.AddProfilePattern(mNotchSquareWFBotProfileCutThrough);
      mBuildCopePattern.AddEdgeComponents(new string[]
      {
        mNotchSquareTFBotComponents.Width, mNotchSquareTFBotComponents.Height,
        mNotchSquareTFBotComponents.Radius
      });
      mBuildCopePattern.AddEdgeComponents(new string[]
      {
        mDepthAxisNotchSquareWRTopComponents.Width, mDepthAxisNotchSquareWRTopComponents.Height,
        mDepthAxisNotchSquareWRTopComponents.Radius
      });
      AddPartialDepthSquareNotch(0.0, mNotchSquareTFBotComponents, mDepthAxisNotchSquareWRTopComponents);
      //  create cope patterns for rectangular notch near top flange:
      mBuildCopePattern =
        new CopePattern(IDNotchSquareTopFlangeOnlyTop_U, CamViewerStrings.CopeNameCornerNotchSquare, mProfilesU,
          mSidesLeftRight, FaceType.TopFlange, CopePattern.Flags.None);
      // Only one flange-only pattern per flange is registered here: top-start on the top flange
      // and bottom-start on the bottom flange. Each uses the flange face as its coping axis and a
      // single plain profile.
      mBuildCopePattern.AddProfilePattern(mNotchSquareTFTopProfile);
      mBuildCopePattern.AddEdgeComponents(new string[]
      {
        mNotchSquareTFTopComponents.Width, mNotchSquareTFTopComponents.Height,
        mNotchSquareTFTopComponents.Radius
      });
      AddStandardSquareNotch(0.0, mNotchSquareTFTopComponents);
      //  create cope patterns for rectangular notch near bottom flange:
      mBuildCopePattern =
        new CopePattern(IDNotchSquareBotFlangeOnlyBot_U, CamViewerStrings.CopeNameCornerNotchSquare, mProfilesU,
          mSidesLeftRight, FaceType.BotFlange, CopePattern.Flags.None);
      mBuildCopePattern.AddProfilePattern(mNotchSquareBFBotProfile);
      mBuildCopePattern.AddEdgeComponents(new string[]
      {
        mNotchSquareBFBotComponents.Width, mNotchSquareBFBotComponents.Height,
        mNotchSquareBFBotComponents.Radius
      });
      AddStandardSquareNotch(0.0, mNotchSquareBFBotComponents);
    } //  end of Build_SquareNotch_U:

    /// <summary>
    /// Registers four patterns for the L profile set: two web notches, one partial-depth
    /// bottom-flange notch and one flange-only top-flange notch. Every Add call passes 0.0, and
    /// none of them adds a delegate match.
    /// </summary>
    private void Build_SquareNotch_L()
    {
      //  create grouping of cope patterns around web notch:
      mBuildCopePattern =
        new CopePattern(IDNotchSquareWebFrontBot_L, CamViewerStrings.CopeNameCornerNotchSquare, mProfilesL,
          mSidesLeftRight, mCopingAxisWeb, CopePattern.Flags.None);
      // The web-front-bottom notch attaches inline full-span profiles to both flanges, with true
      // as the third argument. It then adds the web-front-bottom/web-rear-top cut-through pair.
      mBuildCopePattern.AddProfilePattern(new ProfilePattern(FaceType.TopFlange, CopeSpan.Full, true,
        mEdgeLineVerticalDown));
      mBuildCopePattern.AddProfilePattern(new ProfilePattern(FaceType.BotFlange, CopeSpan.Full, true,
        mEdgeLineVerticalDown));
      mBuildCopePattern.AddProfilePattern(mNotchSquareWFBotProfileCutThrough);
      mBuildCopePattern.AddProfilePattern(mNotchSquareWRTopProfileCutThrough);
      mBuildCopePattern.AddEdgeComponents(new string[]
      {
        mNotchSquareWFBotComponents.Width, mNotchSquareWFBotComponents.Height,
        mNotchSquareWFBotComponents.Radius
      });
      AddStandardSquareNotch(0.0, mNotchSquareWFBotComponents);
      // The web-front-top pattern carries only its cut-through pair, with no inline flange
      // profiles.
      mBuildCopePattern =
        new CopePattern(IDNotchSquareWebFrontOnlyTop_L, CamViewerStrings.CopeNameCornerNotchSquare, mProfilesL,
          mSidesLeftRight, mCopingAxisWeb, CopePattern.Flags.None);
      mBuildCopePattern.AddProfilePattern(mNotchSquareWFTopProfileCutThrough);
      mBuildCopePattern.AddProfilePattern(mNotchSquareWRBotProfileCutThrough);
      mBuildCopePattern.AddEdgeComponents(new string[]
      {
        mNotchSquareWFTopComponents.Width, mNotchSquareWFTopComponents.Height,
        mNotchSquareWFTopComponents.Radius
      });
      AddStandardSquareNotch(0.0, mNotchSquareWFTopComponents);
      //  create grouping of cope patterns around bottom flange notch:
      mBuildCopePattern =
        new CopePattern(IDNotchSquareBotFlangeTop_Partial_L, CamViewerStrings.CopeNameCornerNotchSquarePartialDepth,
          mProfilesL, mSidesLeftRight, mCopingAxisAll_FlangesFirst, CopePattern.Flags.None);
      // This partial-depth pattern uses cut-through profiles on both flanges and both web faces,
      // four in all. Its depth set comes from web-rear-top, which matches one of those
      // cut-throughs.
      mBuildCopePattern.AddProfilePattern(mNotchSquareBFTopProfileCutThrough);
      mBuildCopePattern.AddProfilePattern(mNotchSquareTFBotProfileCutThrough);
      mBuildCopePattern.AddProfilePattern(mNotchSquareWRTopProfileCutThrough);
      mBuildCopePattern.AddProfilePattern(mNotchSquareWFBotProfileCutThrough);
      mBuildCopePattern.AddEdgeComponents(new string[]
      {
        mNotchSquareBFTopComponents.Width, mNotchSquareBFTopComponents.Height,
        mNotchSquareBFTopComponents.Radius
      });
      mBuildCopePattern.AddEdgeComponents(new string[]
      {
        mDepthAxisNotchSquareWRTopComponents.Width, mDepthAxisNotchSquareWRTopComponents.Height,
        mDepthAxisNotchSquareWRTopComponents.Radius
      });
      AddPartialDepthSquareNotch(0.0, mNotchSquareBFTopComponents, mDepthAxisNotchSquareWRTopComponents);
      //  create cope patterns for rectangular notch near top flange:
      mBuildCopePattern =
        new CopePattern(IDNotchSquareTopFlangeOnlyTop_L, CamViewerStrings.CopeNameCornerNotchSquare, mProfilesL,
          mSidesLeftRight, mCopingAxisFlanges, CopePattern.Flags.None);
      mBuildCopePattern.AddProfilePattern(mNotchSquareTFTopProfileCutThrough);
      mBuildCopePattern.AddProfilePattern(mNotchSquareBFBotProfileCutThrough);
      mBuildCopePattern.AddEdgeComponents(new string[]
      {
        mNotchSquareTFTopComponents.Width, mNotchSquareTFTopComponents.Height,
        mNotchSquareTFTopComponents.Radius
      });
      AddStandardSquareNotch(0.0, mNotchSquareTFTopComponents);
    } //  end of Build_SquareNotch_L:

    /// <summary>
    /// Registers eight patterns for the T profile set: two web notches, plus two full-depth, two
    /// partial-depth and two flange-only bottom-flange notches. The full-depth and partial-depth
    /// ones carry the inner-plate delegate match and pass 0.5, while the web and flange-only ones
    /// pass 0.0.
    /// </summary>
    private void Build_SquareNotch_T()
    {
      //  create grouping of cope patterns around web notch:
      mBuildCopePattern =
        new CopePattern(IDNotchSquareWebFrontTop_T, CamViewerStrings.CopeNameCornerNotchSquare, mProfilesT,
          mSidesLeftRight, mCopingAxisWeb, CopePattern.Flags.None);
      // The web-front-top notch attaches inline full-span profiles to both flanges, bottom first,
      // with true as the third argument. The web-front-bottom variant below has no inline flange
      // profiles.
      mBuildCopePattern.AddProfilePattern(new ProfilePattern(FaceType.BotFlange, CopeSpan.Full, true,
        mEdgeLineVerticalDown));
      mBuildCopePattern.AddProfilePattern(new ProfilePattern(FaceType.TopFlange, CopeSpan.Full, true,
        mEdgeLineVerticalDown));
      mBuildCopePattern.AddProfilePattern(mNotchSquareWFTopProfileCutThrough);
      mBuildCopePattern.AddProfilePattern(mNotchSquareWRBotProfileCutThrough);
      mBuildCopePattern.AddEdgeComponents(new string[]
      {
        mNotchSquareWFTopComponents.Width, mNotchSquareWFTopComponents.Height,
        mNotchSquareWFTopComponents.Radius
      });
      AddStandardSquareNotch(0.0, mNotchSquareWFTopComponents);
      mBuildCopePattern =
        new CopePattern(IDNotchSquareWebFrontBot_T, CamViewerStrings.CopeNameCornerNotchSquare, mProfilesT,
          mSidesLeftRight, mCopingAxisWeb, CopePattern.Flags.None);
      mBuildCopePattern.AddProfilePattern(mNotchSquareWFBotProfileCutThrough);
      mBuildCopePattern.AddProfilePattern(mNotchSquareWRTopProfileCutThrough);
      mBuildCopePattern.AddEdgeComponents(new string[]
      {
        mNotchSquareWFBotComponents.Width, mNotchSquareWFBotComponents.Height,
        mNotchSquareWFBotComponents.Radius
      });
      AddStandardSquareNotch(0.0, mNotchSquareWFBotComponents);
      //  create cope patterns for rectangular notch near bottom flange, starting from the top,
      mBuildCopePattern =
        new CopePattern(IDNotchSquareBotFlangeTop_Full_T, CamViewerStrings.CopeNameCornerNotchSquareFullDepth,
          mProfilesT, mSidesLeftRight, mCopingAxisFlanges, CopePattern.Flags.None);
      mBuildCopePattern.AddProfilePattern(new ProfilePattern(FaceType.WebFront, CopeSpan.Full, true,
        mEdgeLineVerticalDown));
      mBuildCopePattern.AddProfilePattern(new ProfilePattern(FaceType.WebRear, CopeSpan.Full, true,
        mEdgeLineVerticalDown));
      mBuildCopePattern.AddProfilePattern(mNotchSquareBFTopProfileCutThrough);
      mBuildCopePattern.AddProfilePattern(mNotchSquareTFBotProfileCutThrough);
      mBuildCopePattern.AddEdgeComponents(new string[]
      {
        mNotchSquareBFTopComponents.Width, mNotchSquareBFTopComponents.Height,
        mNotchSquareBFTopComponents.Radius
      });
      mBuildCopePattern.AddDelegateMatch(DelegateMatch_EdgeIntersectsBothFacesOfAnyInnerPlate,
        new List<ValueType> {FaceType.BotFlange, FaceType.TopFlange, Side.Left});
      AddStandardSquareNotch(0.5, mNotchSquareBFTopComponents);
      //  create cope patterns for rectangular notch near bottom flange, starting from the bottom,
      mBuildCopePattern =
        new CopePattern(IDNotchSquareBotFlangeBot_Full_T, CamViewerStrings.CopeNameCornerNotchSquareFullDepth,
          mProfilesT, mSidesLeftRight, mCopingAxisFlanges, CopePattern.Flags.None);
      mBuildCopePattern.AddProfilePattern(new ProfilePattern(FaceType.WebFront, CopeSpan.Full, true,
        mEdgeLineVerticalDown));
      mBuildCopePattern.AddProfilePattern(new ProfilePattern(FaceType.WebRear, CopeSpan.Full, true,
        mEdgeLineVerticalDown));
      mBuildCopePattern.AddProfilePattern(mNotchSquareBFBotProfileCutThrough);
      mBuildCopePattern.AddProfilePattern(mNotchSquareTFTopProfileCutThrough);
      mBuildCopePattern.AddEdgeComponents(new string[]
      {
        mNotchSquareBFBotComponents.Width, mNotchSquareBFBotComponents.Height,
        mNotchSquareBFBotComponents.Radius
      });
      mBuildCopePattern.AddDelegateMatch(DelegateMatch_EdgeIntersectsBothFacesOfAnyInnerPlate,
        new List<ValueType> {FaceType.BotFlange, FaceType.TopFlange, Side.Left});
      AddStandardSquareNotch(0.5, mNotchSquareBFBotComponents);
      //  create grouping of cope patterns around bottom flange notch:
      mBuildCopePattern =
        new CopePattern(IDNotchSquareBotFlangeTop_Partial_T, CamViewerStrings.CopeNameCornerNotchSquarePartialDepth,
          mProfilesT, mSidesLeftRight, mCopingAxisFlanges, CopePattern.Flags.None);
      // T partial-depth patterns use mCopingAxisFlanges and four cut-through profiles instead of a
      // plain flange profile. Both the top-start and bottom-start variants share
      // mDepthAxisNotchSquareWFTopComponents, which matches their web-front-top cut-through.
      mBuildCopePattern.AddProfilePattern(mNotchSquareBFTopProfileCutThrough);
      mBuildCopePattern.AddProfilePattern(mNotchSquareTFBotProfileCutThrough);
      mBuildCopePattern.AddProfilePattern(mNotchSquareWFTopProfileCutThrough);
      mBuildCopePattern.AddProfilePattern(mNotchSquareWRBotProfileCutThrough);
      mBuildCopePattern.AddEdgeComponents(new string[]
      {
        mNotchSquareBFTopComponents.Width, mNotchSquareBFTopComponents.Height,
        mNotchSquareBFTopComponents.Radius
      });
      mBuildCopePattern.AddEdgeComponents(new string[]
      {
        mDepthAxisNotchSquareWFTopComponents.Width, mDepthAxisNotchSquareWFTopComponents.Height,
        mDepthAxisNotchSquareWFTopComponents.Radius
      });
      mBuildCopePattern.AddDelegateMatch(DelegateMatch_EdgeIntersectsBothFacesOfAnyInnerPlate,
        new List<ValueType> {FaceType.BotFlange, FaceType.TopFlange, Side.Left});
      AddPartialDepthSquareNotch(0.5, mNotchSquareBFTopComponents, mDepthAxisNotchSquareWFTopComponents);
      mBuildCopePattern =
        new CopePattern(IDNotchSquareBotFlangeBot_Partial_T, CamViewerStrings.CopeNameCornerNotchSquarePartialDepth,
          mProfilesT, mSidesLeftRight, mCopingAxisFlanges, CopePattern.Flags.None);
      mBuildCopePattern.AddProfilePattern(mNotchSquareBFBotProfileCutThrough);
      mBuildCopePattern.AddProfilePattern(mNotchSquareTFTopProfileCutThrough);
      mBuildCopePattern.AddProfilePattern(mNotchSquareWFTopProfileCutThrough);
      mBuildCopePattern.AddProfilePattern(mNotchSquareWRBotProfileCutThrough);
      mBuildCopePattern.AddEdgeComponents(new string[]
      {
        mNotchSquareBFBotComponents.Width, mNotchSquareBFBotComponents.Height,
        mNotchSquareBFBotComponents.Radius
      });
      mBuildCopePattern.AddEdgeComponents(new string[]
      {
        mDepthAxisNotchSquareWFTopComponents.Width, mDepthAxisNotchSquareWFTopComponents.Height,
        mDepthAxisNotchSquareWFTopComponents.Radius
      });
      mBuildCopePattern.AddDelegateMatch(DelegateMatch_EdgeIntersectsBothFacesOfAnyInnerPlate,
        new List<ValueType> {FaceType.BotFlange, FaceType.TopFlange, Side.Left});
      AddPartialDepthSquareNotch(0.5, mNotchSquareBFBotComponents, mDepthAxisNotchSquareWFTopComponents);
      //  create cope patterns for rectangular notch near bottom flange, starting from the top,
      mBuildCopePattern =
        new CopePattern(IDNotchSquareBotFlangeOnlyTop_T, CamViewerStrings.CopeNameCornerNotchSquare, mProfilesT,
          mSidesLeftRight, mCopingAxisFlanges, CopePattern.Flags.None);
      // Flange-only T patterns keep the flange cut-through pair of the partial-depth ones but drop
      // the web cut-throughs, the depth set and the delegate match. They therefore register
      // through AddStandardSquareNotch with 0.0.
      mBuildCopePattern.AddProfilePattern(mNotchSquareBFTopProfileCutThrough);
      mBuildCopePattern.AddProfilePattern(mNotchSquareTFBotProfileCutThrough);
      mBuildCopePattern.AddEdgeComponents(new string[]
      {
        mNotchSquareBFTopComponents.Width, mNotchSquareBFTopComponents.Height,
        mNotchSquareBFTopComponents.Radius
      });
      AddStandardSquareNotch(0.0, mNotchSquareBFTopComponents);
      //  create cope patterns for rectangular notch near bottom flange, starting from the bottom,
      mBuildCopePattern =
        new CopePattern(IDNotchSquareBotFlangeOnlyBot_T, CamViewerStrings.CopeNameCornerNotchSquare, mProfilesT,
          mSidesLeftRight, mCopingAxisFlanges, CopePattern.Flags.None);
      // The bottom-start variant swaps in the bottom-flange-bottom/top-flange-top pair and the
      // matching bottom-start component set, and otherwise repeats the block above.
      mBuildCopePattern.AddProfilePattern(mNotchSquareBFBotProfileCutThrough);
      mBuildCopePattern.AddProfilePattern(mNotchSquareTFTopProfileCutThrough);
      mBuildCopePattern.AddEdgeComponents(new string[]
      {
        mNotchSquareBFBotComponents.Width, mNotchSquareBFBotComponents.Height,
        mNotchSquareBFBotComponents.Radius
      });
      AddStandardSquareNotch(0.0, mNotchSquareBFBotComponents);
    } //  end of Build_SquareNotch_T:
  } //  end of CopeLibrary:
} //  end of namespace TALLENEX.Applications.Cam
