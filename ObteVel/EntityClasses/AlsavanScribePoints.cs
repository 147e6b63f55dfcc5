/*
 * Holds one scribe point as a settable X and Y coordinate pair.
 */
namespace ObteVel.EntityClasses
{
    public class AlsavanScribePoints
    {
        public double X { get; set; }
        public double Y { get; set; }

    
    }
}
