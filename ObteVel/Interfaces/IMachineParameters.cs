/*
 * Machine queries for the tool set on the web, top flange, bottom flange and rear web, and the
 * stationary vice position.
 */
using ObteVel.Enums;
using ObteVel.EntityClasses;

namespace ObteVel.Interfaces
{
    public interface IMachineParameters
    {
        ToolSet GetWebToolSet();
        ToolSet GetTopFlangeToolSet();
        ToolSet GetBottomFlangeToolSet();
        ToolSet GetRearWebToolSet();
        StationaryVice GetStationaryVicePosition();
    }
}
