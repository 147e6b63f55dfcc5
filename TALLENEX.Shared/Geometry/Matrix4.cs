namespace TALLENEX.Shared.Geometry
{
    /// <summary>A 4 by 4 transformation matrix: a 3 by 3 rotation and a translation.</summary>
    public partial class Matrix4
    {
        private readonly double[,] m = new double[4, 4];

        public double this[int row, int column]
        {
            get { return m[row, column]; }
            set { m[row, column] = value; }
        }

        /// <summary>A new identity matrix on every read.</summary>
        public static Matrix4 Identity
        {
            get
            {
                Matrix4 output = new Matrix4();
                for (int i = 0; i < 4; i++)
                    output[i, i] = 1;
                return output;
            }
        }

        /// <summary>The upper left 3 by 3 part (the rotation).</summary>
        public Matrix3 Matrix3
        {
            get
            {
                Matrix3 output = new Matrix3();
                for (int i = 0; i < 3; i++)
                    for (int j = 0; j < 3; j++)
                        output[i, j] = m[i, j];
                return output;
            }
            set
            {
                for (int i = 0; i < 3; i++)
                    for (int j = 0; j < 3; j++)
                        m[i, j] = value[i, j];
            }
        }
    }
}
