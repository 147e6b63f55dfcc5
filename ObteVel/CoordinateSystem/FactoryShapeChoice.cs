/*
 * Picks the coordinate-system object for a DSTV header by comparing its Shape with five known
 * values (UB, RSA, PL, PFC, RHS) and building the matching class from that header.
 */
using AC.DSTV;
using AC.StruCam;

using ObteVel.CoordinateSystem;
using ObteVel.Interfaces;
using DstvUtility = AC.DSTV.DstvUtility;

namespace ObteVel.CoordinateSystem
{
    public static class FactoryShapeChoice
    {
        public static IAlsavanCoordinateSystem GetShapeObject(DstvHeader header)
        {
            // Stays null unless one of the five branches below assigns it, so an unlisted shape
            // returns null and callers must check for it.
            IAlsavanCoordinateSystem shapeObj = null;
            if (header.Shape == DstvUtility.Shape.UB)
            {
                shapeObj = new UBShapeCoordinateSystem(header);
            }
            else if (header.Shape == DstvUtility.Shape.RSA)
            {
                shapeObj = new RSACoordinateSystem(header);
            }
            else if (header.Shape == DstvUtility.Shape.PL)
            {
                shapeObj = new PlateCoordinateSystem(header);
            }
            else if (header.Shape == DstvUtility.Shape.PFC)
            {

                shapeObj = new PFCCoordinateSystem(header);

            }
            else if (header.Shape == DstvUtility.Shape.RHS)
            {
                shapeObj = new RHSCoordinateSystem(header);
            }

            return shapeObj;
        }
    }
}
