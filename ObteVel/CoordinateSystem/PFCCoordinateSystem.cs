/*
 * Gives per-face scribing limits across a PFC section, taken from edgeLimit and the DSTV header's
 * profile width and height. Every face reports the positive axis direction. Faces A, B and D run
 * from edgeLimit up to a profile dimension minus edgeLimit, while face C has both limits at zero.
 * Any face outside A to D throws ArgumentOutOfRangeException from either limit method.
 */
using System;
using AC.DSTV;
using AC.StruCam;

using ObteVel.Enums;
using ObteVel.Interfaces;

namespace ObteVel.CoordinateSystem
{
    internal class PFCCoordinateSystem : CoordinateSystemBase, IAlsavanCoordinateSystem
    {
        /// <summary>
        /// Read only by ScribeTopLimit, for ProfileWidth and ProfileHeight.
        /// </summary>
        private readonly DstvHeader header;
  
        public PFCCoordinateSystem(DstvHeader header)
        {
            this.header = header;

        }
 
        public AxisDirection Direction(Face face)
        {
            return AxisDirection.PositiveDirection;
        }

        public double ScribeBottomLimit(Face face, double toolDiameter, double edgeLimit)
        {
            double yBottomLimit = 0.0;

            switch (face)
            {
                case Face.A:
                case Face.B:
                case Face.D:
                    {
                        yBottomLimit = edgeLimit;
                    }
                    break;

                case Face.C:
                    {
                     // Face C's bottom limit matches its zero top limit, so its range is the
                     // single value zero.
                     yBottomLimit =   0.0;
                    }
                    break;

                default:
                    throw new ArgumentOutOfRangeException("face", face, null);
            }
            return yBottomLimit;
        }

        public double ScribeTopLimit(Face face, double toolDiameter, double edgeLimit)
        {
            double yTopLimit = 0.0;

            switch (face)
            {
                case Face.D:
                    {
                        // Example: ProfileWidth 100 and edgeLimit 10 give a top limit of 90 for
                        // faces D and B.
                        yTopLimit = (header.ProfileWidth - edgeLimit);
                    }
                    break;
                case Face.B:
                    {
                        yTopLimit = (header.ProfileWidth - edgeLimit);
                    }
                    break;

                case Face.A:
                    {
                        // Face A is bounded by ProfileHeight, not ProfileWidth as faces B and D
                        // are; for example, height 200 and edgeLimit 10 give 190.
                        yTopLimit = (header.ProfileHeight - edgeLimit);
                    }
                    break;
                case Face.C:
                    {
                        yTopLimit = 0.00;
                    }
                    break;

                default:
                    throw new ArgumentOutOfRangeException("face", face, null);
            }
            return yTopLimit;
        }
    }
}
