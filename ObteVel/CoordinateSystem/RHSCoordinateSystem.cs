using System;
using AC.DSTV;
using ObteVel.Enums;
using ObteVel.Interfaces;
using AC.StruCam;

namespace ObteVel.CoordinateSystem
{
    /// <summary>
    /// 1	Flange A 0.55 PO q6 D90  X660 Y45 DN17 DS24
    /// √	Flange A is at the top of the profile, and can be scribed with all marking tools (Dsca, marking punch etc…).
    /// 2	Flange B 0.55 PU q6 D90  X10 Y125 DN9 DS17
    /// √	Flange B is at the left of the profile, and can be scribed with all marking tools (Dscb, marking punch etc…).
    /// 3	Flange C 0.55 PO q6 D90  X660 Y165 DN9  DS17
    /// √	Flange C is at the bottom of the profile, and can be scribed with all marking tools (Dscc! Marking punch etc…).
    /// 4	Flange D 0.55 PU q6 D90  X740 Y125 DN25 DS32
    /// √	Flange D is at the right of the profile, and can be scribed with all marking tools (Dscc, marking punch etc…).
    /// </summary>
    internal class RHSCoordinateSystem : CoordinateSystemBase, IAlsavanCoordinateSystem
    {
        private readonly DstvHeader header;

        public RHSCoordinateSystem(DstvHeader header)
        {
            this.header = header;
        }

        public AxisDirection Direction(Face face)
        {
            return AxisDirection.PositiveDirection;
        }

        /// <summary>
        /// The bottom scribe limit is the edge margin alone, and it is the same on every face.
        /// </summary>
        public double ScribeBottomLimit(Face face, double toolDiameter, double edgeLimit)
        {
            return edgeLimit;
        }

        /// <summary>
        /// The top scribe limit is the face's extent minus the edge margin. For example, a profile
        /// width of 200 with an edge limit of 10 gives 190. The tool diameter is not used.
        /// </summary>
        public double ScribeTopLimit(Face face, double toolDiameter, double edgeLimit)
        {
            var result = 0.0;
            switch (face)
            {
                case Face.Bo:
                case Face.Bu:
                    // Bo and Bu faces run across the profile width.
                    result = header.ProfileWidth - edgeLimit;
                    break;
                case Face.Ov:
                case Face.Un:
                    // Ov and Un faces run across the profile height.
                    result = header.ProfileHeight - edgeLimit;
                    break;
                default:
                    throw new ArgumentOutOfRangeException("face", face, null);
            }
            return result;
        }
    }
}
