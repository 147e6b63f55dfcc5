/*
 * Translates DSTV shapes and faces into the section codes and face codes used on output.
 * GetSectionCode maps each shape to a FaceCodes value, and flats, tubes and unlisted shapes become
 * Undefined. GetHoleFaceCode returns a two-letter string and GetAlsavanFaceCode returns an
 * AlsavanFace. Both switch on the DSTV face and, for some faces, on whether the shape is an angle.
 * The methods keep no state, so they can be called in any order.
 */
using AC.DSTV;
using AC.DSTV.DstvUtility;
using AC.StruCam;
using ObteVel.EntityClasses;
using ObteVel.Enums;
using ObteVel.Interfaces;

namespace ObteVel
{
    /// <summary>
    /// Numbers are fixed explicitly; Undefined is 0, so an unassigned FaceCodes value reads as
    /// Undefined.
    /// </summary>
    public enum FaceCodes
    {
        Undefined = 0,
        I = 1,
        U = 2,
        L = 3,
        X = 4,
        F = 5,
        Q = 6
    }

    public static class ObteVel
    {
        public static FaceCodes GetSectionCode(Shape shape)
        {
            FaceCodes alsavanSectionCode;

            switch (shape)
            {
                case Shape.DSTV_FASL:
                    alsavanSectionCode = FaceCodes.F;
                    break;
                case Shape.DSTV_FLAT:
                    alsavanSectionCode = FaceCodes.Undefined;
                    break;
                case Shape.DSTV_I:
                    alsavanSectionCode = FaceCodes.I;
                    break;
                case Shape.DSTV_L:
                    alsavanSectionCode = FaceCodes.L;
                    break;
                case Shape.DSTV_UL:
                    alsavanSectionCode = FaceCodes.U;
                    break;
                case Shape.DSTV_OTHER:
                // DSTV_OTHER, DSTV_RHS and DSTV_SHS all share the X code.
                case Shape.DSTV_RHS:
                case Shape.DSTV_SHS:
                    alsavanSectionCode = FaceCodes.X;
                    break;
                case Shape.DSTV_TUBE:
                    alsavanSectionCode = FaceCodes.Undefined;
                    break;
                // Both DSTV_U and DSTV_UL map to U.
                case Shape.DSTV_U:
                    alsavanSectionCode = FaceCodes.U;
                    break;
                default:
                    alsavanSectionCode = FaceCodes.Undefined;
                    break;
            }
            return alsavanSectionCode;
        }

        /// <summary>
        /// Get the DSTV value HoleProperties.Face
        /// </summary>
        /// <param name="shape"></param>
        /// <param name="dstvHoleFace"></param>
        /// <returns></returns>
        public static string GetHoleFaceCode(Shape shape, Face dstvHoleFace)
        {
            // FI and every unlisted face fall through to the default and return this empty string
            // rather than a code.
            string alsavanHoleFaceCode = "";

            switch (dstvHoleFace)
            {
                case Face.FU:
                    // On a non-angle this gives "DC", the same code Fv gets.
                    alsavanHoleFaceCode = shape == Shape.DSTV_L ? "DB" : "DC"; // due to swap for Angles..
                    break;
                case Face.Fo: // Fo"=Face B), 
                    alsavanHoleFaceCode = "DA"; // 'Web
                    break;
                case Face.Fv:
                    alsavanHoleFaceCode = "DC";
                    break;
                default:
                    break;
            }

            return alsavanHoleFaceCode;
        }

        /// <summary>
        /// Get the DSTV value HoleProperties.Face
        /// </summary>
        /// <param name="shape"></param>
        /// <param name="dstvHoleFace"></param>
        /// <returns></returns>
        public static AlsavanFace GetAlsavanFaceCode(Shape shape, Face dstvHoleFace)
        {
            // Returned unchanged for any face the switch does not list.
            var alsavanHoleFaceCode = AlsavanFace.C;

            switch (dstvHoleFace)
            {
                case Face.FU:
                    alsavanHoleFaceCode = AlsavanFace.A;
                    break;
                case Face.FI:  // FI"=Face A),
                    // Example: FI on a DSTV_L shape gives B, and on a DSTV_I shape gives D.
                    alsavanHoleFaceCode = shape == Shape.DSTV_L ? AlsavanFace.B : AlsavanFace.D; // due to swap for Angles..
                    break;
                case Face.Fo: // Fo"=Face B), 
                    // On an angle Fo gives A, the same face FU maps to.
                    alsavanHoleFaceCode = shape == Shape.DSTV_L ? AlsavanFace.A : AlsavanFace.B; // 'Web
                    break;
                case Face.Fv: // Fv
                    alsavanHoleFaceCode = AlsavanFace.C; // 'end
                    break;
                default:
                    break;
            }

            return alsavanHoleFaceCode;
        }

    }
}
