/*
 * Scribe trimming limits for UB sections. On the web faces the usable band stays clear of the
 * flange thickness, root radius and half the tool diameter at both ends of the profile height. On
 * the flanges it is the flange width less the edge limit on each side. Any face outside these four
 * throws ArgumentOutOfRangeException.
 */
using System;
using AC.DSTV;
using AC.StruCam;
using ObteVel.Enums;
using ObteVel.Interfaces;

namespace ObteVel.CoordinateSystem
{
	class UBShapeCoordinateSystem : CoordinateSystemBase, IAlsavanCoordinateSystem
	{
		private readonly DstvHeader header;
		
		public UBShapeCoordinateSystem(DstvHeader header)
		{
			this.header = header;
			
		}

		

		public AxisDirection Direction(Face face)
		{
			return AxisDirection.PositiveDirection;
		}

		public double ScribeBottomLimit(Face face, double toolDiameter, double edgeLimit)
		{
			double bottomScribeLimit = 0;

			switch (face)
			{
				case Face.RearWeb:
				case Face.Web:
					// With FlangeThickness 10, RootRadius 8, tool diameter 10 and edge limit 5
					// this gives 10 + 8 + 5 + 5 = 28, and the top limit on a 300-high profile
					// becomes 272.
					bottomScribeLimit = header.FlangeThickness + header.RootRadius + (0.5*toolDiameter) + edgeLimit;
					break;
					
				case Face.TopFlange:
				case Face.BottomFlange:
					bottomScribeLimit = edgeLimit;
					break;

				case Face.Undefined:
				default:
					throw new ArgumentOutOfRangeException("face", face, null);
			}

			return bottomScribeLimit;
		}

		public double ScribeTopLimit(Face face, double toolDiameter, double edgeLimit)
		{

			double topScribeLimit = 0;

			switch (face)
			{
				case Face.TopFlange:
				case Face.BottomFlange:
					topScribeLimit = header.FlangeWidth - edgeLimit;
					break;


				case Face.RearWeb:
				case Face.Web:
					topScribeLimit = header.ProfileHeight - (header.FlangeThickness + header.RootRadius + (0.5*toolDiameter) + edgeLimit);
					break;

				default:
					throw new ArgumentOutOfRangeException("face", face, null);
			}

			return topScribeLimit;
		}
    }
}
