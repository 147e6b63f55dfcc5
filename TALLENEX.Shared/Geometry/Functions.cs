using System;
using System.Drawing;

namespace TALLENEX.Shared.Geometry
{
    /// <summary>Intersection tests between points, circles and (rotated) rectangles.</summary>
    public static partial class Functions
    {
        /// <summary>True when the point lies in or on the circle.</summary>
        public static bool PointIntersectsWithCircle(Vector2 point, Vector2 centre, double radius)
        {
            return (point - centre).LengthSquared() <= radius * radius;
        }

        /// <summary>True when the rectangle and the circle share any point.</summary>
        public static bool RectangleIntersectsWithCircle(RectangleF rectangle, Vector2 centre, double radius)
        {
            // The rectangle's point nearest the centre.
            Vector2 nearest = new Vector2(
                Math.Max(rectangle.Left, Math.Min(centre.X, rectangle.Right)),
                Math.Max(rectangle.Top, Math.Min(centre.Y, rectangle.Bottom)));
            return PointIntersectsWithCircle(nearest, centre, radius);
        }

        /// <summary>True when two rectangles, each turned by its angle (radians) about its Location, overlap.</summary>
        public static bool RotatedRectanglesIntersect(RectangleF a, RectangleF b, double angleA, double angleB)
        {
            Vector2[] cornersA = Corners(a, angleA);
            Vector2[] cornersB = Corners(b, angleB);
            // Separating axis test over the edge normals of both rectangles.
            foreach (double angle in new double[] { angleA, angleB })
            {
                foreach (Vector2 axis in new Vector2[] { Matrix2.Rotation(angle) * Vector2.XAxis, Matrix2.Rotation(angle) * Vector2.YAxis })
                {
                    double minA, maxA, minB, maxB;
                    Project(cornersA, axis, out minA, out maxA);
                    Project(cornersB, axis, out minB, out maxB);
                    if (maxA < minB || maxB < minA)
                        return false;
                }
            }
            return true;
        }

        /// <summary>The smallest rectangle holding the rectangle and the point.</summary>
        public static RectangleF Expand(this RectangleF rectangle, Vector2 point)
        {
            float left = Math.Min(rectangle.Left, (float)point.X);
            float top = Math.Min(rectangle.Top, (float)point.Y);
            float right = Math.Max(rectangle.Right, (float)point.X);
            float bottom = Math.Max(rectangle.Bottom, (float)point.Y);
            return RectangleF.FromLTRB(left, top, right, bottom);
        }

        private static Vector2[] Corners(RectangleF r, double angle)
        {
            Matrix2 rotation = Matrix2.Rotation(angle);
            Vector2 origin = r.Location;
            return new Vector2[]
            {
                origin,
                origin + rotation * new Vector2(r.Width, 0),
                origin + rotation * new Vector2(r.Width, r.Height),
                origin + rotation * new Vector2(0, r.Height),
            };
        }

        private static void Project(Vector2[] corners, Vector2 axis, out double min, out double max)
        {
            min = double.MaxValue;
            max = double.MinValue;
            foreach (Vector2 corner in corners)
            {
                double d = corner % axis;
                min = Math.Min(min, d);
                max = Math.Max(max, d);
            }
        }
    }
}
