/*
 * Four faces, A to D, returned by ObteVel.GetAlsavanFaceCode.
 */
using AC.StruCam;
using ObteVel.Enums;
using ObteVel.Interfaces;

namespace ObteVel.Enums
{
    public enum AlsavanFace
    {
        A,
        B,
        C,
        D,
    }


}
