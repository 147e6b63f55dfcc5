/*
 * Scribe trimming limits for plates. The X limits come from the base class, the bottom limit is
 * the edge limit on every face, and the top limit is measured down from the profile height on the
 * web.
 */
using AC.DSTV;
using AC.StruCam;
using ObteVel.Enums;
using ObteVel.Interfaces;

namespace ObteVel.CoordinateSystem
{
	class PlateCoordinateSystem : CoordinateSystemBase, IAlsavanCoordinateSystem
	{
		private readonly DstvHeader header;
		
		public PlateCoordinateSystem(DstvHeader header)
		{
			this.header = header;
		}

		public AxisDirection Direction(Face face)
		{
			return AxisDirection.PositiveDirection;
		}
		public double ScribeBottomLimit(Face face, double toolDiameter, double edgeLimit)
		{
			return edgeLimit;
			
		}

		public double ScribeTopLimit(Face face, double toolDiameter, double edgeLimit)
		{
			double TRIMATTHIS = 0;
			if (face == Face.Web)
			{
				return header.ProfileHeight - edgeLimit;
				
			}
			return TRIMATTHIS;
			
		}
	}
}
