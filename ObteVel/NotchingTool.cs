/*
 * Kind of notching tool for a macro; NotSet is the default value.
 */
namespace ObteVel
{
    public enum NotchingTool
    {
        NotSet,
        Triangular,
        Rectangular
    }
}
