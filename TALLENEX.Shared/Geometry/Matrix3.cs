using System;

namespace TALLENEX.Shared.Geometry
{
    /// <summary>A 3 by 3 matrix acting on column vectors.</summary>
    public partial class Matrix3
    {
        private readonly double[,] m = new double[3, 3];

        public double this[int row, int column]
        {
            get { return m[row, column]; }
            set { m[row, column] = value; }
        }

        public static Matrix3 Identity
        {
            get
            {
                Matrix3 output = new Matrix3();
                for (int i = 0; i < 3; i++)
                    output[i, i] = 1;
                return output;
            }
        }

        /// <summary>Rotation about X, then Y, then Z axes fixed to the body: Rx(x) * Ry(y) * Rz(z), angles in radians.</summary>
        public static Matrix3 EulerAnglesXYZ(double x, double y, double z)
        {
            return Axis(1, 2, x) * Axis(2, 0, y) * Axis(0, 1, z);
        }

        // Rotation in the plane of axes a and b (a towards b).
        private static Matrix3 Axis(int a, int b, double angle)
        {
            Matrix3 output = Identity;
            double c = Math.Cos(angle), s = Math.Sin(angle);
            output[a, a] = c; output[a, b] = -s;
            output[b, a] = s; output[b, b] = c;
            return output;
        }

        public static Matrix3 operator *(Matrix3 a, Matrix3 b)
        {
            Matrix3 output = new Matrix3();
            for (int i = 0; i < 3; i++)
                for (int j = 0; j < 3; j++)
                    for (int k = 0; k < 3; k++)
                        output[i, j] += a[i, k] * b[k, j];
            return output;
        }
    }
}
