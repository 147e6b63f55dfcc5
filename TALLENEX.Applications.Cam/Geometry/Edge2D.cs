/*
 * Edge2D holds one edge of a cut outline: its start and end points and, for an arc, its centre and
 * direction. It also gives a readable one-line description with coordinates rounded to two places.
 */
using System;
using TALLENEX.Shared.Geometry;

namespace TALLENEX.Applications.Cam.Geometry
{
    /// <summary>An edge of a cut outline in face coordinates: a line, or an arc about a centre.</summary>
    public class Edge2D
    {
        public Edge2D(Vector2 start, Vector2 end)
        {
            Start = start;
            End = end;
        }

        public Edge2D(Vector2 start, Vector2 end, Vector2 centre, bool clockwise)
            : this(start, end)
        {
            IsArc = true;
            Centre = centre;
            Clockwise = clockwise;
        }

        public Vector2 Start { get; private set; }
        public Vector2 End { get; private set; }
        public bool IsArc { get; private set; }
        public Vector2 Centre { get; private set; }
        public bool Clockwise { get; private set; }
        /// <summary>
        /// Measured from Start to the centre only; nothing checks that End lies on the same circle.
        /// </summary>
        public double Radius { get { return IsArc ? (Start - Centre).Length() : 0; } }

        public override string ToString()
        {
            if (IsArc)
                return string.Format("arc  {0} -> {1} centre {2} r={3:0.##} {4}", Point(Start), Point(End), Point(Centre), Radius, Clockwise ? "cw" : "acw");
            return string.Format("line {0} -> {1}", Point(Start), Point(End));
        }

        private static string Point(Vector2 v)
        {
            // Adding 0.0 turns a negative zero left by rounding, such as from -0.001, into
            // positive zero.
            return string.Format("({0:0.##}, {1:0.##})", Math.Round(v.X, 2) + 0.0, Math.Round(v.Y, 2) + 0.0);
        }
    }
}
