namespace TALLENEX.Applications.Cam
{
	using System;
	using System.Collections.Generic;
	using AC.DSTV;
	using AC.DSTV.DstvUtility;
	using TALLENEX.Shared.Geometry;
	using TALLENEX.Shared.StruCad;

	/// <summary>
	/// A piece as the CAM view shows it: its section, its faces (profile views) with their holes.
	/// </summary>
	public class PieceView
	{
		private readonly Piece mOriginalPiece;
		private readonly ShapeType mShapeType;
		private readonly Dictionary<FaceType, ProfileView> mProfileViews = new Dictionary<FaceType, ProfileView>();
		private readonly Dictionary<FaceType, DimensionalReference> mHoleReferencePoints = new Dictionary<FaceType, DimensionalReference>();

		public PieceView(Piece originalPiece, ShapeType shapeType)
		{
			mOriginalPiece = originalPiece;
			mShapeType = shapeType;
			Section section = originalPiece.Section;
			mProfileViews[FaceType.WebFront] = new ProfileView(FaceType.WebFront, section.WebThickness);
			mProfileViews[FaceType.WebRear] = new ProfileView(FaceType.WebRear, section.WebThickness);
			mProfileViews[FaceType.TopFlange] = new ProfileView(FaceType.TopFlange, section.FlangeThickness);
			mProfileViews[FaceType.BotFlange] = new ProfileView(FaceType.BotFlange, section.FlangeThickness);
			foreach (FaceType face in mProfileViews.Keys)
				mHoleReferencePoints[face] = DimensionalReference.Bottom;
		}

		/// <summary>
		/// The view of a piece read from a DSTV file: its ST sizes and shape, and a HoleView for each hole
		/// of its BO block on the face the hole lies on.
		/// </summary>
		public PieceView(DstvData data)
			: this(new Piece(new Section { Depth = data.Header.ProfileHeight, Width = data.Header.FlangeWidth,
				FlangeThickness = data.Header.FlangeThickness, WebThickness = data.Header.WebThickness }), ShapeTypeOf(data.Header.Shape))
		{
			foreach (DstvHole hole in data.Holes)
			{
				FaceType face = FaceTypeOf(hole.Face);
				HoleType type = hole.IsAPopMark() ? HoleType.PopMark : (hole.TypeOfHole == DstvHole.HoleType.Slotted ? HoleType.Slot : HoleType.Regular);
				Vector2 position = new Vector2(hole.X, hole.Y);
				Vector2 slotEnd = position + Matrix2.Rotation(hole.SlotAngle * Math.PI / 180.0) * new Vector2(hole.SlotLength, 0);
				GetProfileView(face).Holes.Add(new HoleView(this, face, type, hole.Diameter, position, slotEnd, 0, hole.Diameter, false));
			}
		}

		private static FaceType FaceTypeOf(Face face)
		{
			switch (face)
			{
				case Face.Fo: return FaceType.TopFlange;
				case Face.FU: return FaceType.BotFlange;
				case Face.FI: return FaceType.WebRear;
				default: return FaceType.WebFront;
			}
		}

		private static ShapeType ShapeTypeOf(Shape shape)
		{
			switch (shape)
			{
				case Shape.DSTV_I:
				case Shape.Beam:
				case Shape.IBeam: return ShapeType.IBeam;
				case Shape.DSTV_U: return ShapeType.Channel;
				case Shape.DSTV_L: return ShapeType.Angle;
				case Shape.DSTV_FLAT:
				case Shape.FlatBar: return ShapeType.Plate;
				case Shape.DSTV_RHS:
				case Shape.DSTV_SHS: return ShapeType.RectangularHollow;
				case Shape.DSTV_TUBE: return ShapeType.RoundHollow;
				case Shape.DSTV_UL: return ShapeType.ColdRolled;
				case Shape.DSTV_FASL: return ShapeType.TSection;
				default: return ShapeType.Special;
			}
		}

		/// <summary>The piece the view was made from.</summary>
		public Piece OriginalPiece { get { return mOriginalPiece; } }

		/// <summary>The section shape.</summary>
		public ShapeType ShapeType { get { return mShapeType; } }

		/// <summary>The edge each face's hole positions are shown from.</summary>
		public Dictionary<FaceType, DimensionalReference> HoleReferencePoints { get { return mHoleReferencePoints; } }

		/// <summary>The holes of every face.</summary>
		public List<HoleView> Holes
		{
			get
			{
				List<HoleView> holes = new List<HoleView>();
				foreach (ProfileView profile in mProfileViews.Values)
					holes.AddRange(profile.Holes);
				return holes;
			}
		}

		/// <summary>The view of one face.</summary>
		public ProfileView GetProfileView(FaceType face)
		{
			return mProfileViews[face];
		}

		/// <summary>Whether hole positions on the face are shown mirrored, measured from its top edge.</summary>
		public bool FlipHoleForDisplay(FaceType face)
		{
			return mHoleReferencePoints[face] == DimensionalReference.Top;
		}

		/// <summary>
		/// A point of a face in the view's plane, where the faces lie unfolded one above the other:
		/// bottom flange, web (front and rear), top flange.
		/// </summary>
		public Vector2 ConvertProfilePointToGlobalPoint(FaceType face, Vector2 point)
		{
			Section section = mOriginalPiece.Section;
			switch (face)
			{
				case FaceType.BotFlange:
					return point;
				case FaceType.TopFlange:
					return point + new Vector2(0, section.Width + section.Depth);
				default:
					return point + new Vector2(0, section.Width);
			}
		}
	}
}
