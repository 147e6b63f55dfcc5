/*
 * Supplies the X-axis scribe trimming limits used by the shape coordinate systems: edgeTolerance
 * in from the start and edgeTolerance in from length.
 */
using AC.DSTV;
using AC.StruCam;

namespace ObteVel.CoordinateSystem
{
	class CoordinateSystemBase	
	{
		public double ScribeLeftLimit(Face face, double toolDiameter, double edgeTolerance)
		{
			return edgeTolerance;
		}

		public double ScribeRightLimit(Face face, double length, double toolDiameter, double edgeTolerance)
		{
			return length - edgeTolerance;
		}
	}
}
