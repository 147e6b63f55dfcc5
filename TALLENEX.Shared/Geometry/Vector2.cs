/*
 * A plane point or direction stored as a value type. The arithmetic operators return new vectors,
 * % gives the dot product, and implicit conversions to and from PointF let geometry and drawing
 * code mix the two types.
 */
using System;
using System.Drawing;

namespace TALLENEX.Shared.Geometry
{
    /// <summary>A point or direction in a plane. Other files may add members (partial).</summary>
    public partial struct Vector2
    {
        public double X;
        public double Y;

        public Vector2(double x, double y)
        {
            X = x;
            Y = y;
        }

        public static Vector2 Zero { get { return new Vector2(0, 0); } }
        public static Vector2 XAxis { get { return new Vector2(1, 0); } }
        public static Vector2 YAxis { get { return new Vector2(0, 1); } }

        /// <summary>
        /// Taken from LengthSquared; for (3, 4) that is 25, giving 5. Comparisons can use
        /// LengthSquared directly and skip the square root.
        /// </summary>
        public double Length()
        {
            return Math.Sqrt(LengthSquared());
        }

        public double LengthSquared()
        {
            return X * X + Y * Y;
        }

        public static Vector2 operator +(Vector2 a, Vector2 b) { return new Vector2(a.X + b.X, a.Y + b.Y); }
        public static Vector2 operator -(Vector2 a, Vector2 b) { return new Vector2(a.X - b.X, a.Y - b.Y); }
        public static Vector2 operator -(Vector2 a) { return new Vector2(-a.X, -a.Y); }
        public static Vector2 operator *(Vector2 a, double s) { return new Vector2(a.X * s, a.Y * s); }
        public static Vector2 operator *(double s, Vector2 a) { return new Vector2(a.X * s, a.Y * s); }

        /// <summary>Dot product.</summary>
        public static double operator %(Vector2 a, Vector2 b) { return a.X * b.X + a.Y * b.Y; }

        /// <summary>
        /// The conversion to PointF narrows each double to float and can lose precision; the
        /// conversion back is exact.
        /// </summary>
        public static implicit operator PointF(Vector2 v) { return new PointF((float)v.X, (float)v.Y); }
        public static implicit operator Vector2(PointF p) { return new Vector2(p.X, p.Y); }

        public override string ToString()
        {
            // string.Format uses the current culture, so the decimal separator can vary between
            // machines.
            return string.Format("({0}, {1})", X, Y);
        }
    }
}
