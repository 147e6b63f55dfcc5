/*
 * Maps DSTV faces of a profile to an axis direction and to the lower and upper scribing limits
 * across that face, reading section sizes from the DstvHeader given to the constructor. Direction
 * is negative only for FI. The limits pull in from the plate edges by the edge limit and, near the
 * other plate, also by its thickness, the root radius and half the tool diameter. Fo and Fv get a
 * positive direction and limits of 0, and any other face throws ArgumentOutOfRangeException.
 */
using AC.DSTV;
using AC.StruCam;
using ObteVel.Enums;
using ObteVel.Interfaces;
using System;

namespace ObteVel.CoordinateSystem
{
    class RSACoordinateSystem : CoordinateSystemBase, IAlsavanCoordinateSystem
    {
        /// <summary>
        /// Set once in the constructor and read on every limit call, so the limits follow whatever
        /// values the header holds at call time.
        /// </summary>
        private readonly DstvHeader header;

        public RSACoordinateSystem(DstvHeader header)
        {
            this.header = header;
        }

        public AxisDirection Direction(Face face)
        {
            AxisDirection direction = AxisDirection.PositiveDirection;

            switch (face)
            {
                case Face.FI:  // Flang
                    direction = AxisDirection.NegativeDirection;
                    break;
                case Face.FU:  //web
                    direction = AxisDirection.PositiveDirection;
                    break;
                case Face.Fo:
                case Face.Fv:
                    break;
                default:
                    throw new ArgumentOutOfRangeException("face", face, null);
            }

            return direction;
        }

        public double ScribeBottomLimit(Face face, double toolDiameter, double edgeLimit)
        {
            var bottomLimit = 0.0d;
            switch (face)
            {
                case Face.FU:  //web
                    // Example: web thickness 10, root radius 12, tool diameter 6 and edge limit 5
                    // give 10 + 12 + 3 + 5 = 30.
                    bottomLimit = header.WebThickness + header.RootRadius+0.5 * toolDiameter + edgeLimit;
                    break;
                case Face.FI: // Flang
                    bottomLimit = edgeLimit;
                    break;
                case Face.Fo:
                case Face.Fv:
                    break;
                default:
                    throw new ArgumentOutOfRangeException("face", face, null);
            }
            return bottomLimit;
        }

        public double ScribeTopLimit(Face face, double toolDiameter, double edgeLimit)
        {
            var topLimit = 0.0d;
            switch (face)
            {
                case Face.FU:  //web
                    // The web's top limit only subtracts the edge limit, with no tool or root
                    // radius term.
                    topLimit = header.ProfileWidth - edgeLimit;
                    break;
                case Face.FI: // Flang
                    // Example: profile height 300, flange thickness 15, root radius 12, tool
                    // diameter 6 and edge limit 5 give 300 - 15 - 12 - 3 - 5 = 265.
                    topLimit = header.ProfileHeight
                                - header.FlangeThickness
                                - header.RootRadius
                                - 0.5 * toolDiameter
                                 - edgeLimit;
                    break;
                case Face.Fo:
                case Face.Fv:
                    break;
                default:
                    throw new ArgumentOutOfRangeException("face", face, null);
            }
            return topLimit;
        }


    }
}
