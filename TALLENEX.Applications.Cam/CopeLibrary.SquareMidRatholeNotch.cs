/*
 * Registers cope patterns for square mid-notch ratholes, one build method per profile family (B,
 * L, U, I, T), and holds shared tables for variable names and face codes. Each build step puts a
 * new CopePattern into the shared field mBuildCopePattern, adds one or two profile patterns to it,
 * then calls AddStandardMidSquareNotch with the matching notch components, so each step must
 * finish before the next reassigns the field. The Unknown section builds a read-only pattern
 * spanning every face. NotchSquareCentreComponents turns raw expressions into "name=expression"
 * strings and derives diagram expressions from their prefixes.
 */
using System;
using System.Collections.Generic;

namespace TALLENEX.Applications.Cam {
	public partial class CopeLibrary {
		#region Fields

		/// <summary>
		/// Lazy&lt;T&gt; builds a single CopeLibrary on the first read of Value, and by default
		/// only one thread runs the factory.
		/// </summary>
		private static readonly Lazy<CopeLibrary> _impl = new Lazy<CopeLibrary>(() => new CopeLibrary());

		#endregion

		#region MidNotchRathole

		/// <summary>
		/// Builds two web patterns for B profiles, bottom side then top side. Each pairs a
		/// cut-through web-front profile with a web-rear profile of the opposite side, such as WF
		/// bottom with WR top.
		/// </summary>
		private void Build_SquareMidRatholeNotch_B() {

			// WEB 4 BOT SQUARE MID NOTCH

			mBuildCopePattern = new CopePattern(IDMidNotchRatholeWebBot_B, CamViewerStrings.CopeNameMidSquareNotch, mProfilesB, CopeSide.Bot, mCopingAxisWeb);

			mBuildCopePattern.AddProfilePattern(mMidNotchSquareRatholeWFBotProfileCutThrough);
			mBuildCopePattern.AddProfilePattern(mMidNotchSquareRatholeWRTopProfileCutThrough);

			AddStandardMidSquareNotch(mMidNotchSquareWFBotComponents);

			// WEB 3 TOP SQUARE MID NOTCH

			mBuildCopePattern = new CopePattern(IDMidNotchRatholeWebTop_B, CamViewerStrings.CopeNameMidSquareNotch, mProfilesB, CopeSide.Top, mCopingAxisWeb);

			mBuildCopePattern.AddProfilePattern(mMidNotchSquareRatholeWFTopProfileCutThrough);
			mBuildCopePattern.AddProfilePattern(mMidNotchSquareRatholeWRBotProfileCutThrough);

			AddStandardMidSquareNotch(mMidNotchSquareWFTopComponents);
		}

		/// <summary>
		/// For L profiles, the bottom pattern is cut along the flange coping axis with
		/// top-flange-top and bottom-flange-bottom profiles. The top pattern repeats the web top
		/// step from the B build.
		/// </summary>
		private void Build_SquareMidRatholeNotch_L() {
			// FLANGE 4 BOT SQUARE MID NOTCH

			mBuildCopePattern = new CopePattern(IDMidNotchRatholeFlangeBot_L, CamViewerStrings.CopeNameMidSquareNotch, mProfilesL, CopeSide.Bot, mCopingAxisFlanges);

			mBuildCopePattern.AddProfilePattern(mMidNotchSquareRatholeTFTopProfileCutThrough);
			mBuildCopePattern.AddProfilePattern(mMidNotchSquareRatholeBFBotProfileCutThrough);

			AddStandardMidSquareNotch(mMidNotchSquareBFBotComponents);

			// WEB 3 TOP SQUARE MID NOTCH		

			mBuildCopePattern = new CopePattern(IDMidNotchRatholeWebTop_L, CamViewerStrings.CopeNameMidSquareNotch, mProfilesL, CopeSide.Top, mCopingAxisWeb);

			mBuildCopePattern.AddProfilePattern(mMidNotchSquareRatholeWFTopProfileCutThrough);
			mBuildCopePattern.AddProfilePattern(mMidNotchSquareRatholeWRBotProfileCutThrough);

			AddStandardMidSquareNotch(mMidNotchSquareWFTopComponents);
		}


		/// <summary>
		/// For U profiles, each pattern names its face type directly instead of a coping axis and
		/// adds one profile that is not cut through. Both patterns use CopeSide.Bot, one on each
		/// flange.
		/// </summary>
		private void Build_SquareMidRatholeNotch_U() {
			// FLANGE BOT BOT SQUARE MID NOTCH

			mBuildCopePattern = new CopePattern(IDMidNotchRatholeBotFlangeBot_U, CamViewerStrings.CopeNameMidSquareNotch, mProfilesU, CopeSide.Bot, FaceType.BotFlange);

			mBuildCopePattern.AddProfilePattern(mMidNotchSquareRatholeBFBotProfile);

			AddStandardMidSquareNotch(mMidNotchSquareBFBotComponents);


			// FLANGE TOP BOT SQUARE MID NOTCH

			mBuildCopePattern = new CopePattern(IDMidNotchRatholeTopFlangeBot_U, CamViewerStrings.CopeNameMidSquareNotch, mProfilesU, CopeSide.Bot, FaceType.TopFlange);

			mBuildCopePattern.AddProfilePattern(mMidNotchSquareRatholeTFTopProfile);

			AddStandardMidSquareNotch(mMidNotchSquareTFTopComponents);
		}

		private void Build_SquareMidRatholeNotch_I() {
			// FLANGE BOT BOT SQUARE MID NOTCH
			mBuildCopePattern = new CopePattern(IDMidNotchRatholeBotFlangeBot_I, CamViewerStrings.CopeNameMidSquareNotch, mProfilesI, CopeSide.Bot, FaceType.BotFlange);

			mBuildCopePattern.AddProfilePattern(mMidNotchSquareRatholeBFBotProfile);

			AddStandardMidSquareNotch(mMidNotchSquareBFBotComponents);


			// FLANGE BOT TOP SQUARE MID NOTCH

			mBuildCopePattern = new CopePattern(IDMidNotchRatholeBotFlangeTop_I, CamViewerStrings.CopeNameMidSquareNotch, mProfilesI, CopeSide.Top, FaceType.BotFlange);

			mBuildCopePattern.AddProfilePattern(mMidNotchSquareRatholeBFTopProfile);

			AddStandardMidSquareNotch(mMidNotchSquareBFTopComponents);


			// FLANGE TOP BOT SQUARE MID NOTCH

			mBuildCopePattern = new CopePattern(IDMidNotchRatholeTopFlangeBot_I, CamViewerStrings.CopeNameMidSquareNotch, mProfilesI, CopeSide.Bot, FaceType.TopFlange);

			mBuildCopePattern.AddProfilePattern(mMidNotchSquareRatholeTFTopProfile);

			AddStandardMidSquareNotch(mMidNotchSquareTFTopComponents);


			// FLANGE TOP TOP SQUARE MID NOTCH

			mBuildCopePattern = new CopePattern(IDMidNotchRatholeTopFlangeTop_I, CamViewerStrings.CopeNameMidSquareNotch, mProfilesI, CopeSide.Top, FaceType.TopFlange);

			mBuildCopePattern.AddProfilePattern(mMidNotchSquareRatholeTFBotProfile);

			AddStandardMidSquareNotch(mMidNotchSquareTFBotComponents);
		}



		/// <summary>
		/// For T profiles, builds a bottom web pattern like the B build, then a bottom and a top
		/// flange pattern along the flange coping axis, each with two cut-through profiles.
		/// </summary>
		private void Build_SquareMidRatholeNotch_T() {
			// WEB 4 BOT SQUARE MID NOTCH

			mBuildCopePattern = new CopePattern(IDMidNotchRatholeWebBot_T, CamViewerStrings.CopeNameMidSquareNotch, mProfilesT, CopeSide.Bot, mCopingAxisWeb);

			mBuildCopePattern.AddProfilePattern(mMidNotchSquareRatholeWFBotProfileCutThrough);
			mBuildCopePattern.AddProfilePattern(mMidNotchSquareRatholeWRTopProfileCutThrough);

			AddStandardMidSquareNotch(mMidNotchSquareWFBotComponents);


			// FLANGE 3 BOT SQUARE MID NOTCH

			mBuildCopePattern = new CopePattern(IDMidNotchRatholeFlangeBot_T, CamViewerStrings.CopeNameMidSquareNotch, mProfilesT, CopeSide.Bot, mCopingAxisFlanges);

			mBuildCopePattern.AddProfilePattern(mMidNotchSquareRatholeTFTopProfileCutThrough);
			mBuildCopePattern.AddProfilePattern(mMidNotchSquareRatholeBFBotProfileCutThrough);

			AddStandardMidSquareNotch(mMidNotchSquareBFBotComponents);



			// FLANGE 3 TOP SQUARE MID NOTCH

			mBuildCopePattern = new CopePattern(IDMidNotchRatholeFlangeTop_T, CamViewerStrings.CopeNameMidSquareNotch, mProfilesT, CopeSide.Top, mCopingAxisFlanges);

			mBuildCopePattern.AddProfilePattern(mMidNotchSquareRatholeTFBotProfileCutThrough);
			mBuildCopePattern.AddProfilePattern(mMidNotchSquareRatholeBFTopProfileCutThrough);

			AddStandardMidSquareNotch(mMidNotchSquareBFTopComponents);
		}


		#endregion

		#region Test


		public static string IDTest { get { return "Test"; } }

		private void BuildTestLibrary() {
			Build_Test();
		}

		/// <summary>
		/// Reports the range 0 to 0 for every variable passed in.
		/// </summary>
		private void Delegate_TestGetVariableBounds(CopeVariable var, out double min, out double max) {
			min = max = 0;
		}

		public void DelegateSet_Test(CopeVariable var) {
		}

		public void DelegateGet_Test(CopeVariable var) {
		}

		private void Build_Test() {
		}
		#endregion

		#region Unknown

		public static string IDUnknownCut { get { return "Unknown"; } }

		private void BuildUnknownLibrary() {
			// The pattern covers all profiles and all sides with FaceType.Unknown, and
			// CopePattern.Flags.ReadOnly is set on it.
			mBuildCopePattern = new CopePattern(IDUnknownCut, CamViewerStrings.CopeNameUnknown, mProfilesAll, mSidesAll, FaceType.Unknown, CopePattern.Flags.ReadOnly);
			// For every face, adds a full-span profile with a vertical-down edge line and
			// registers one match delegate next to it, so profiles and delegates are added in
			// pairs.
			foreach (var face in Cope.AllFaces) {

				mBuildCopePattern.AddProfilePattern(new ProfilePattern(face, CopeSpan.Full, false, mEdgeLineVerticalDown));

				mBuildCopePattern.AddDelegateMatch(DelegateMatch_Never, null);
			}

			// Registers the pattern only after every face has been added.
			AddPattern(mBuildCopePattern);
		}

		/// <summary>
		/// Each value is a distinct power of two, so values can be combined bitwise. None is 0x1,
		/// not 0, so a zero value matches no named member.
		/// </summary>
		public enum CopeTypeFlags {
			None = 0x1,
			Mitre = 0x2,
			Notch = 0x4,
			SquareNotch = 0x8,
			ChamferedNotch = 0x10,
			CornerNotch = 0x20,
			MiddleNotch = 0x40,
			Unknown = 0x80,
		}


		#endregion

		/// <summary>
		/// A variable's name is looked up by index: 14 span names, 2 radius names and 8 angle
		/// names.
		/// </summary>
		public static string[] SpanVariableNames = new string[] { "a", "b", "c", "d", "e", "f", "g", "h", "i", "j", "k", "l", "m", "n" };
		public static string[] RadiusVariableNames = new string[] { "r", "s" };
		public static string[] AngleVariableNames = new string[] { "α", "β", "γ", "δ", "ε", "ζ", "η", "θ" };

		/// <summary>
		/// Covers only the four real faces. Looking up any other FaceType, such as Unknown, with
		/// the indexer throws KeyNotFoundException.
		/// </summary>
		public static Dictionary<FaceType, string> FaceTypeToFaceCode = new Dictionary<FaceType, string>() { 
			{ FaceType.WebFront, "wf" },
			{ FaceType.WebRear, "wr" },
			{ FaceType.TopFlange, "tf" },
			{ FaceType.BotFlange, "bf" }
		};
		/// <summary>
		/// The exact inverse of FaceTypeToFaceCode. Codes are lower-case two-letter strings, and
		/// the default string comparer is case-sensitive.
		/// </summary>
		public static Dictionary<string, FaceType> FaceCodeToFaceType = new Dictionary<string, FaceType>() { 
			{ "wf", FaceType.WebFront },
			{ "wr", FaceType.WebRear },
			{ "tf", FaceType.TopFlange },
			{ "bf", FaceType.BotFlange }
		};

		/// <summary>
		/// Holds the width, height and radius expressions of a centre square notch as
		/// "name=expression" strings, plus diagram expressions derived from them.
		/// </summary>
		internal class NotchSquareCentreComponents {
			private readonly string[] mWidthExpression;
			private readonly string[] mHeightExpression;
			private readonly string[] mRadiusExpression;


			private readonly string[] mDiagramWidthExpressions;
			private readonly string[] mDiagramHeightExpressions;

			/// <summary>
			/// The private parameterless constructor means instances can only be made with every
			/// expression supplied.
			/// </summary>
			private NotchSquareCentreComponents() { }

			public NotchSquareCentreComponents(string widthExpression0, string widthExpression1, string heightExpression0, string heightExpression1, string heightExpression2, string radiusExpression0, string radiusExpression1) {
				// Each entry joins a CopeLibrary component name, "=", and the given expression.
				// Position in the array matches the digit in the component name.
				mWidthExpression = new string[] { CopeLibrary.CentreNotchComponentWidth0 + "=" + widthExpression0, CopeLibrary.CentreNotchComponentWidth1 + "=" + widthExpression1 };
				mHeightExpression = new string[] { CopeLibrary.CentreNotchComponentHeight0 + "=" + heightExpression0, CopeLibrary.CentreNotchComponentHeight1 + "=" + heightExpression1, CopeLibrary.CentreNotchComponentHeight2 + "=" + heightExpression2 };
				mRadiusExpression = new string[] { CopeLibrary.CentreNotchComponentRadius0 + "=" + radiusExpression0, CopeLibrary.CentreNotchComponentRadius1 + "=" + radiusExpression1 };

				// Keeps the text up to and including the first '.', so "-x.y" gives "-x.". If
				// there is no '.', IndexOf returns -1, the length becomes 0 and the prefix is
				// empty. A null argument throws here.
				string til0 = widthExpression0.Substring(0, widthExpression0.IndexOf(".") + 1);
				string til1 = widthExpression1.Substring(0, widthExpression1.IndexOf(".") + 1);
				string til2 = heightExpression0.Substring(0, heightExpression0.IndexOf(".") + 1);

				// Removes every '-' in the prefix, so "-x." becomes "x.".
				til0 = til0.Replace("-", "");
				til1 = til1.Replace("-", "");
				til2 = til2.Replace("-", "");

				// Builds entries 0 to 2 from the prefixes of width 0, width 1 and height 0, each
				// followed by "boundsEdge". For example, prefix "x." gives "<name>0=x.boundsEdge".
				mDiagramWidthExpressions = new string[] { NotchComponent_DiagramWidthExpression + "0" + "=" + til0 + "boundsEdge", NotchComponent_DiagramWidthExpression + "1" + "=" + til1 + "boundsEdge", NotchComponent_DiagramWidthExpression + "2" + "=" + til2 + "boundsEdge" };
				// The right-hand sides are the same as in the diagram width entries; only the name
				// on the left differs.
				mDiagramHeightExpressions = new string[] { NotchComponent_DiagramHeightExpression + "0" + "=" + til0 + "boundsEdge", NotchComponent_DiagramHeightExpression + "1" + "=" + til1 + "boundsEdge", NotchComponent_DiagramHeightExpression + "2" + "=" + til2 + "boundsEdge" };
			}

			public string[] Width { get { return mWidthExpression; } }
			public string[] Height { get { return mHeightExpression; } }
			public string[] Radius { get { return mRadiusExpression; } }

			public string[] diagramWidthExpressions { get { return mDiagramWidthExpressions; } }
			public string[] diagramHeightExpressions { get { return mDiagramHeightExpressions; } }
		}
	}
}
