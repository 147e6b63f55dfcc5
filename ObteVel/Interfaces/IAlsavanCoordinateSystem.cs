/*
 * Gives, for each DSTV face, the axis direction and four scribe limits from the tool diameter and
 * an edge allowance. The right limit also takes the piece length.
 */
using AC.DSTV;
using AC.StruCam;
using ObteVel.Enums;

namespace ObteVel.Interfaces
{
    public interface IAlsavanCoordinateSystem
    {
        AxisDirection Direction(Face face);

        double ScribeBottomLimit(Face face, double toolDiameter, double edgeLimit);

        double ScribeTopLimit(Face face, double toolDiameter, double edgeLimit);

        double ScribeLeftLimit(Face face, double toolDiameter, double edgeTolerance);

        double ScribeRightLimit(Face face, double length, double toolDiameter, double edgeTolerance);
    }
}
