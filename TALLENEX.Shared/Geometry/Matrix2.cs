/*
 * Rotates vectors in the plane: Rotation builds a 2 by 2 matrix and the * operator applies it to a
 * Vector2.
 */
using System;

namespace TALLENEX.Shared.Geometry
{
    /// <summary>A 2 by 2 matrix acting on column vectors.</summary>
    public partial class Matrix2
    {
        public double M11, M12, M21, M22;

        public Matrix2(double m11, double m12, double m21, double m22)
        {
            M11 = m11; M12 = m12; M21 = m21; M22 = m22;
        }

        /// <summary>Anticlockwise rotation by an angle in radians.</summary>
        public static Matrix2 Rotation(double angle)
        {
            double c = Math.Cos(angle), s = Math.Sin(angle);
            // The rows are (cos, -sin) and (sin, cos), so an angle of π/2 maps (1, 0) to (0, 1).
            return new Matrix2(c, -s, s, c);
        }

        public static Vector2 operator *(Matrix2 m, Vector2 v)
        {
            return new Vector2(m.M11 * v.X + m.M12 * v.Y, m.M21 * v.X + m.M22 * v.Y);
        }
    }
}
