/*
 * Works out how much mitred end cuts take off a piece, from its width or profile height and the
 * start and end mitre angles, each angle passed through ToRadians before Math.Tan.
 * CalculateOriginOffset reuses the front-cut formula on the start mitre alone. The length
 * calculation subtracts a front cut, which only a positive start mitre produces, and a back cut,
 * which only a negative end mitre produces. A zero angle, a negative start or a positive end adds
 * nothing.
 */
using ObteVel.Helper;
using System;
using System.Linq;

namespace ObteVel
{
    /// <summary>
    /// Conversions from DSTV to AlsavanCoordinate system.
    /// </summary>
    static class AlsavanPieceProperties
    {
        /// <summary>
        /// Calculate the "take off".
        /// </summary>
        /// <param name="profileHeight"></param>
        /// <param name="alsavanWebMitres"></param>
        internal static double CalculateOriginOffset(double profileHeight, Mitres alsavanWebMitres)
        {
            return CalculateFrontCut(profileHeight, alsavanWebMitres.Start);
        }

        /// <summary>
        /// For example, width 200, a start mitre whose tangent is 0.5 and an end mitre of 0 give a
        /// front cut of 100 and no back cut, so a length of 1000 becomes 900.
        /// </summary>
        internal static double CalculateLengthOfPieceAgainstStationaryVice(double lengthOfPiece
            , double widthOfPiece, Mitres webbMitres)
        {
            var actualLength = lengthOfPiece;
            var frontCut = CalculateFrontCut(widthOfPiece, webbMitres.Start);
            actualLength = actualLength - frontCut;
            var backCut = CalculateBackCut(widthOfPiece, webbMitres.End);
            actualLength = actualLength - backCut;
            return actualLength;
        }

        /// <summary>
        /// Zero or negative angles return 0, so this only ever shortens the start of the piece.
        /// </summary>
        private static double CalculateFrontCut(double widthOfPiece, double mitreAngle)
        {
            var frontCut = 0.0d;
            if (mitreAngle > 0)
            {
                frontCut = widthOfPiece * Math.Tan(mitreAngle.ToRadians());
            }
            return frontCut;
        }

        private static double CalculateBackCut(double widthOfPiece, double mitreAngle)
        {
            var backCut = 0.0d;
            if (mitreAngle < 0)
            {
                // For widths above zero and angles between -90 and 0 degrees the tangent, and so
                // the product, is negative, so Math.Abs gives the positive amount that the caller
                // subtracts.
                backCut = Math.Abs(widthOfPiece * Math.Tan(mitreAngle.ToRadians()));
            }
            return backCut;
        }
    }

}
