/*
 * Result of an intersection test, holding its kind and parameter; it starts as NoIntersection with
 * parameter 0.
 */
using AC.StruCam;

namespace ObteVel
{
    internal class InterSectionResult
    {
        public InterSectionType InterSection { get; set; }

        public double IntersectionParameter { get; set; }


        public InterSectionResult()
        {
            InterSection = InterSectionType.NoIntersection;
        }

        internal enum InterSectionType
        {
            NoIntersection,
            IntersectionFound,
            WholeLine
        }
    }
}
