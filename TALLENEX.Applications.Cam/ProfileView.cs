namespace TALLENEX.Applications.Cam
{
	using System;
	using System.Collections.Generic;
	using TALLENEX.Shared.Geometry;

	/// <summary>
	/// One face of a piece as the CAM view shows it: its plate depth and its holes.
	/// </summary>
	public class ProfileView
	{
		private readonly FaceType mFace;
		private readonly double mPlateDepth;
		private readonly List<HoleView> mHoles = new List<HoleView>();

		public ProfileView(FaceType face, double plateDepth)
		{
			mFace = face;
			mPlateDepth = plateDepth;
		}

		/// <summary>The face shown.</summary>
		public FaceType Face { get { return mFace; } }

		/// <summary>The thickness of the material of the face.</summary>
		public double PlateDepth { get { return mPlateDepth; } }

		/// <summary>The holes on the face.</summary>
		public List<HoleView> Holes { get { return mHoles; } }

		/// <summary>
		/// True when another hole of the face comes closer to the hole's centre line (the segment between
		/// the centres of a slot's ends, else its centre) than the sum of both radii.
		/// </summary>
		public bool HoleCentreLineIsClashing(HoleView hole)
		{
			foreach (HoleView other in mHoles)
			{
				if (other == hole)
					continue;
				double distance = SegmentDistance(CentreLineStart(hole), CentreLineEnd(hole), CentreLineStart(other), CentreLineEnd(other));
				if (distance < ((double)hole.Diameter + (double)other.Diameter) / 2.0)
					return true;
			}
			return false;
		}

		private static Vector2 CentreLineStart(HoleView hole)
		{
			return hole.Position;
		}

		private static Vector2 CentreLineEnd(HoleView hole)
		{
			bool slot = hole.HoleType == HoleType.Slot || hole.HoleType == HoleType.SquareSlot;
			return slot ? hole.SlotEndPosition : hole.Position;
		}

		// Shortest distance between the segments a-b and c-d.
		private static double SegmentDistance(Vector2 a, Vector2 b, Vector2 c, Vector2 d)
		{
			if (Cross(b - a, c - a) * Cross(b - a, d - a) < 0 && Cross(d - c, a - c) * Cross(d - c, b - c) < 0)
				return 0;
			return Math.Min(Math.Min(PointDistance(a, c, d), PointDistance(b, c, d)),
				Math.Min(PointDistance(c, a, b), PointDistance(d, a, b)));
		}

		private static double Cross(Vector2 u, Vector2 v)
		{
			return u.X * v.Y - u.Y * v.X;
		}

		// Distance from p to the segment a-b.
		private static double PointDistance(Vector2 p, Vector2 a, Vector2 b)
		{
			Vector2 ab = b - a;
			double t = ab.LengthSquared() == 0 ? 0 : Math.Max(0, Math.Min(1, ((p - a) % ab) / ab.LengthSquared()));
			return (p - (a + t * ab)).Length();
		}
	}
}
