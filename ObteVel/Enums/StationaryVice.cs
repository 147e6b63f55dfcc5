/*
 * Where the stationary vice sits, as reported by IMachineParameters.
 */
namespace ObteVel.Enums
{
    public enum StationaryVice
    {
        Top,
        Bottom
    }
}
