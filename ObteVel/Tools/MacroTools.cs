/*
 * Supplies fixed macro tool settings: a 50.0 rectangular tool width and a rotating blade.
 */
namespace ObteVel.Tools
{
    public class MacroTools : IMacrosTools
    {
        public double RectangularToolWidth()
        {
            return 50.00;
        }

        public bool HasRotatingBlade()
        {
            return true;
        }
    }
}
