/*
 * Sign of the axis on a face, returned by RSACoordinateSystem.Direction.
 */
using AC.DSTV;
using AC.StruCam;
using ObteVel.Enums;
using ObteVel.Interfaces;

namespace ObteVel.Enums
{
    public enum AxisDirection
    {
        PositiveDirection,
        NegativeDirection
    }
}
