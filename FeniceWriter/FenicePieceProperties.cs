/*
 * Works out how much a mitred end takes off a piece. A positive start angle gives a front cut, a
 * negative end angle gives a back cut, and each cut is the width times the tangent of the angle in
 * degrees.
 */
using ObteVel.Helper;

namespace FeniceWriter
{
    internal class FenicePieceProperties
    {
        internal FenicePieceProperties()
        {
        }

        /// <summary>
        /// Only the start angle counts here, so a zero or negative start mitre gives an offset of
        /// zero.
        /// </summary>
        internal double CalculateOriginOffset(double profileHeight, Mitres feniceWebMitres)
        {
            return CalculateFrontCut(profileHeight, feniceWebMitres.Start);
        }

        /// <summary>
        /// Example: length 1000, width 100, start 45 and end -45 give 1000 - 100 - 100 = 800, while
        /// a negative start or positive end takes nothing off.
        /// </summary>
        internal double CalculateLengthOfPieceAgainstStationaryVice(double lengthOfPiece, double widthOfPiece, Mitres webbMitres)
        {
            double length = lengthOfPiece;

            double frontCut = CalculateFrontCut(widthOfPiece, webbMitres.Start);
            length = length - frontCut;

            double backCut = CalculateBackCut(widthOfPiece, webbMitres.End);
            length = length - backCut;

            return length;
        }

        private double CalculateFrontCut(double widthOfPiece, double mitreAngle)
        {
            double frontCut = 0;
            if (mitreAngle > 0)
            {
                frontCut = widthOfPiece * System.Math.Tan(mitreAngle.ToRadians());
            }
            return frontCut;
        }

        private double CalculateBackCut(double widthOfPiece, double mitreAngle)
        {
            double backCut = 0;
            if (mitreAngle < 0)
            {
                backCut = System.Math.Abs(widthOfPiece * System.Math.Tan(mitreAngle.ToRadians()));
            }
            return backCut;
        }
    }
}
