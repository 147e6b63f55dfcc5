using System.Collections.Generic;

namespace AC.DSTV
{
    /// <summary>
    /// One marking line (KO or PU block) on one face.
    /// </summary>
    public class DstvScribeContour
    {
        public DstvScribeContour()
        {
            MarkPoint = new List<DstvScribePoint>();
        }

        public Face Face { get; set; }

        public List<DstvScribePoint> MarkPoint { get; private set; }
    }

    /// <summary>
    /// One point of a marking line; Radius is the arc radius to this point, 0 for a straight line.
    /// </summary>
    public class DstvScribePoint : Location
    {
        public DstvScribePoint(Face face, double x, double y)
        {
            Face = face;
            X = x;
            Y = y;
        }

        public double X { get; set; }

        public double Y { get; set; }

        public double Radius { get; set; }
    }
}
