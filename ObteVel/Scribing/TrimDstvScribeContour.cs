/*
 * Cuts a scribe polyline at the line where X or Y equals a given value and keeps the part on the
 * chosen side. TrimScribe walks each pair of neighbouring points and uses Intersect to classify
 * the segment as lying on the cut line, crossing it or missing it. It records each kept piece as a
 * pair of points in a scratch contour. MoveTrimmedScribePointsToScribeContours then joins pairs
 * that touch into polylines and starts a new contour at each gap. The result can hold no contours,
 * one contour, or several, and each keeps the original face.
 */
using AC.DSTV;
using AC.DSTV.DstvUtility;
using System;
using System.Collections.Generic;

namespace ObteVel.Scribing
{
    public class TrimDstvScribeContour
    {
        /// <summary>
        /// GreaterThan keeps the side whose coordinate is above the cut value, and LestThan keeps
        /// the side below it.
        /// </summary>
        public enum Direction
        {
            GreaterThan = 0,
            LestThan
        }
        /// <summary>
        /// Picks which coordinate the cut value is compared with, giving a cut line of X = value or
        /// Y = value.
        /// </summary>
        public enum CoordinateAxis
        {
            XAxis = 0,
            YAxis
        }

        /// <summary>
        /// Fixed once built: the fields are only set in the constructor and exposed through
        /// getters.
        /// </summary>
        public class TrimScribeParams
        {
            private double cutValue;
            private CoordinateAxis coordinateAxis;
            private Direction direction;

            public TrimScribeParams(double cutValue, CoordinateAxis coordinateAxis, Direction direction)
            {
                this.cutValue = cutValue;
                this.coordinateAxis = coordinateAxis;
                this.direction = direction;
            }

            public double CutValue
            {
                get
                {
                    return cutValue;
                }

            }

            public CoordinateAxis CoordinateAxis
            {
                get
                {
                    return coordinateAxis;
                }
            }

            public Direction Direction
            {
                get
                {
                    return direction;
                }
            }
        }

        public static List<DstvScribeContour> TrimScribe(TrimScribeParams trimScribeParams,
            DstvScribeContour contour, Shape shape)
        {
            List<DstvScribeContour> trimmedContours = new List<DstvScribeContour>();

            Direction direction = trimScribeParams.Direction;

            DstvScribeContour currentScribeContour = new DstvScribeContour { Face = contour.Face };

            // The contour needs at least one point, or indexing element 0 throws. A single point
            // runs no loop pass and returns an empty list.
            var prevPoint = contour.MarkPoint[0];
            var prevPointCoordinateAxisValue = (trimScribeParams.CoordinateAxis == CoordinateAxis.XAxis) ? prevPoint.X : prevPoint.Y;
            // Each pass handles the segment from point i-1 to point i. No closing segment from the
            // last point back to the first is formed.
            for (int i = 1; i < contour.MarkPoint.Count; i++)
            {
                var currentPoint = contour.MarkPoint[i];
                var currentPointCoordinateAxisValue = (trimScribeParams.CoordinateAxis == CoordinateAxis.XAxis) ? currentPoint.X : currentPoint.Y;

                InterSectionResult isResult = Intersect(trimScribeParams.CoordinateAxis,
                    trimScribeParams.CutValue, prevPoint, currentPoint);

                switch (isResult.InterSection)
                {
                    // Both ends lie within 0.001 of the cut line, so the segment is kept whatever
                    // the direction.
                    case InterSectionResult.InterSectionType.WholeLine: //all points in both entities are collinear
                        currentScribeContour.MarkPoint.Add(prevPoint);
                        currentScribeContour.MarkPoint.Add(currentPoint);
                        break;

                    case InterSectionResult.InterSectionType.IntersectionFound:
                        double interSectionCoordinateValue;

                        DstvScribePoint interSectionPoint;
                        if (trimScribeParams.CoordinateAxis == CoordinateAxis.XAxis)
                        {
                            // Linear interpolation of the other coordinate. Example: (0,0) to
                            // (10,20) cut at X = 4 gives a parameter of 0.4 and Y = 0 + 20 × 0.4 =
                            // 8, so the crossing is (4,8).
                            interSectionCoordinateValue = prevPoint.Y + (currentPoint.Y - prevPoint.Y) * isResult.IntersectionParameter;
                            interSectionPoint = new DstvScribePoint(contour.Face, trimScribeParams.CutValue, interSectionCoordinateValue);
                        }
                        else
                        {
                            interSectionCoordinateValue = prevPoint.X + (currentPoint.X - prevPoint.X) * isResult.IntersectionParameter;
                            interSectionPoint = new DstvScribePoint(contour.Face, interSectionCoordinateValue, trimScribeParams.CutValue);
                        }
                        // For GreaterThan the wanted side is above the cut value. If the end is
                        // above it, the segment runs from the crossing to the end; otherwise it
                        // runs from the start to the crossing.
                        if (direction == Direction.GreaterThan)
                        {
                            if (currentPointCoordinateAxisValue > trimScribeParams.CutValue) // out
                            {
                                currentScribeContour.MarkPoint.Add(interSectionPoint);
                                currentScribeContour.MarkPoint.Add(currentPoint);
                            }
                            else  // in
                            {
                                currentScribeContour.MarkPoint.Add(prevPoint);
                                currentScribeContour.MarkPoint.Add(interSectionPoint);
                            }
                        }
                        else
                        {
                            // Mirror of the GreaterThan case: an end below the cut keeps
                            // crossing-to-end, and otherwise start-to-crossing is kept.
                            if (currentPointCoordinateAxisValue < trimScribeParams.CutValue) // out
                            {
                                currentScribeContour.MarkPoint.Add(interSectionPoint);
                                currentScribeContour.MarkPoint.Add(currentPoint);
                            }
                            else  // in
                            {
                                currentScribeContour.MarkPoint.Add(prevPoint);
                                currentScribeContour.MarkPoint.Add(interSectionPoint);
                            }

                        }
                        break;
                    case InterSectionResult.InterSectionType.NoIntersection: //Coincident points - does not intersect and both points either inside or outside CuttingPlane -treated as out
                        if (direction == Direction.GreaterThan)
                        {
                            // With no crossing, both ends lie strictly on the same side of the
                            // cut, so a minimum above the cut means the whole segment is on the
                            // kept side.
                            if (Math.Min(prevPointCoordinateAxisValue, currentPointCoordinateAxisValue) > trimScribeParams.CutValue) // only include where both points are "in" the plane..
                            {
                                currentScribeContour.MarkPoint.Add(prevPoint);
                                currentScribeContour.MarkPoint.Add(currentPoint);
                            }
                        }
                        else
                        {
                            // Since both ends share a side here, a minimum below the cut means
                            // both ends are below, and the segment is kept whole.
                            if (Math.Min(prevPointCoordinateAxisValue, currentPointCoordinateAxisValue) < trimScribeParams.CutValue) // only include where both points are "in" the plane..
                            {
                                currentScribeContour.MarkPoint.Add(prevPoint);
                                currentScribeContour.MarkPoint.Add(currentPoint);
                            }
                        }
                        break;
                }

                // The current point becomes the start of the next segment, with its axis value
                // carried along so it is not read again.
                prevPoint = currentPoint;
                prevPointCoordinateAxisValue = currentPointCoordinateAxisValue;
            }

            // Points were added strictly in pairs, which the grouping step relies on. If nothing
            // was kept, an empty list is returned.
            if (currentScribeContour.MarkPoint.Count > 0)
            {
                trimmedContours.AddRange(MoveTrimmedScribePointsToScribeContours(contour, currentScribeContour));
            }

            return trimmedContours;
        }

        /// <summary>
        /// Walks the kept pairs in order. When a pair starts where the previous pair ended, only
        /// the new end point is appended, so the polyline continues. Otherwise the current contour
        /// is closed and a new one starts. Example: pairs (A,B), (B,C), (D,E) give the contours
        /// [A,B,C] and [D,E].
        /// </summary>
        private static List<DstvScribeContour> MoveTrimmedScribePointsToScribeContours(DstvScribeContour contour,
            DstvScribeContour intersectionContour)
        {
            List<DstvScribeContour> trimmedContours = new List<DstvScribeContour>();

            var resultContour = new DstvScribeContour { Face = contour.Face };

            resultContour.MarkPoint.Add(intersectionContour.MarkPoint[0]);
            resultContour.MarkPoint.Add(intersectionContour.MarkPoint[1]);

            // Integer division, one count per kept segment.
            int contourNumber = intersectionContour.MarkPoint.Count / 2;
            // A single kept segment becomes one two-point contour.
            if (contourNumber == 1)
            {
                if (resultContour.MarkPoint.Count > 1)
                {
                    trimmedContours.Add(resultContour);
                }
            }
            else
            {
                for (int contourIdx = 0; contourIdx < contourNumber - 1; contourIdx++)
                {
                    // idx1 is the end of pair contourIdx and idx2 is the start of the next pair.
                    int idx1 = 2 * contourIdx + 1;
                    int idx2 = 2 * (contourIdx + 1);
                    // Ends closer than 0.001 in both X and Y count as the same point.
                    if (Math.Abs(intersectionContour.MarkPoint[idx1].X - intersectionContour.MarkPoint[idx2].X) < 0.001 &&
                        Math.Abs(intersectionContour.MarkPoint[idx1].Y - intersectionContour.MarkPoint[idx2].Y) < 0.001)
                    {
                        resultContour.MarkPoint.Add(intersectionContour.MarkPoint[idx2 + 1]);
                    }
                    else
                    {
                        trimmedContours.Add(resultContour);
                        resultContour = new DstvScribeContour { Face = contour.Face };
                        resultContour.MarkPoint.Add(intersectionContour.MarkPoint[idx2]);
                        resultContour.MarkPoint.Add(intersectionContour.MarkPoint[idx2 + 1]);
                    }

                    // The loop has no step after the final comparison, so the contour still being
                    // built is added here.
                    if (contourIdx == contourNumber - 2)
                    {
                        if (resultContour.MarkPoint.Count > 1)
                        {
                            trimmedContours.Add(resultContour);
                        }
                    }
                }
            }

            return trimmedContours;
        }

        /// <summary>
        /// Returns the parameter t = (cut - start) / (end - start) along the segment on the chosen
        /// axis. A value of 0 is the start point and 1 is the end point.
        /// </summary>
        private static InterSectionResult Intersect(CoordinateAxis coordinate,
            double intersectionValue, DstvScribePoint startPoint, DstvScribePoint endPoint)
        {
            // The parameter stays at Double.MaxValue unless a crossing is found, so it only has
            // meaning for IntersectionFound.
            InterSectionResult isResult = new InterSectionResult
            {
                IntersectionParameter = Double.MaxValue,
                InterSection = InterSectionResult.InterSectionType.NoIntersection
            };

            double startPointValue = (coordinate == CoordinateAxis.XAxis ? startPoint.X : startPoint.Y);
            double endPointValue = (coordinate == CoordinateAxis.XAxis ? endPoint.X : endPoint.Y);

            // Catching an almost constant axis value here keeps the division below from using a
            // near-zero denominator.
            if (Math.Abs(endPointValue - startPointValue) < 0.001)  // vertical segment
            {
                double l = startPointValue;
                if (Math.Abs(l - intersectionValue) < 0.001)  // coincident
                {
                    isResult.InterSection = InterSectionResult.InterSectionType.WholeLine;
                    return isResult;
                }
                if (intersectionValue < l || intersectionValue > l)
                {
                    isResult.InterSection = InterSectionResult.InterSectionType.NoIntersection;
                    return isResult;
                }
            }

            double SmallestCoordinate = Math.Min(startPointValue, endPointValue);
            double LargestCoordinate = Math.Max(startPointValue, endPointValue);

            if (intersectionValue >= SmallestCoordinate && intersectionValue <= LargestCoordinate) //given the parameter, find intersection point
            {
                // Example: start X 0, end X 10 and cut 4 give (4 - 0) / (10 - 0) = 0.4. Because
                // the cut lies between the two values, t falls between 0 and 1.
                double headIntersectionParameter = (intersectionValue - startPointValue) / (endPointValue - startPointValue);

                if (headIntersectionParameter < 0 || headIntersectionParameter > 1) //if 0<=Hp<=1 then the intersection value was within at least one of the segments
                {
                    isResult.InterSection = InterSectionResult.InterSectionType.NoIntersection;
                    return isResult;
                }
                isResult.InterSection = InterSectionResult.InterSectionType.IntersectionFound;
                isResult.IntersectionParameter = headIntersectionParameter;
            }
            else
            {
                isResult.InterSection = InterSectionResult.InterSectionType.NoIntersection;
            }

            return isResult;
        }
    }
}
