using System.Collections.Generic;
using AC.StruCam;
using ObteVel.EntityClasses;

using ObteVel.Enums;
using ObteVel.Interfaces;
using ObteVel.Tools;

namespace ObteVel
{
    /// <summary>
    /// Fixed machine setup. The web is on face C, the top flange on A, the bottom flange on B and
    /// the rear web on D.
    /// </summary>
    public class MachineParameters : IMachineSetUp, IMachineParameters, IMacrosSupported, IMacrosTools
    {
        public ToolSet GetWebToolSet()
        {
            ToolSet tools = new ToolSet(AlsavanFace.C);
            return tools;
        }

        public ToolSet GetTopFlangeToolSet()
        {
            ToolSet tools = new ToolSet(AlsavanFace.A);
            return tools;
        }

        public ToolSet GetBottomFlangeToolSet()
        {
            ToolSet tools = new ToolSet(AlsavanFace.B);
            return tools;
        }

        public ToolSet GetRearWebToolSet()
        {
            ToolSet tools = new ToolSet(AlsavanFace.D);
            return tools;
        }

        public StationaryVice GetStationaryVicePosition()
        {
            return StationaryVice.Top;
        }

        public List<string> GetListOfMacrosSupported()
        {
            // The supported list is empty, so CheckBarContainsOnlySupportedMacros fails for any
            // bar that has macros, and its spacing is then 0.
            return new List<string>();
        }

        public double RectangularToolWidth()
        {
            // Rectangular notching width used in the spacing formula width minus parameter.
            return 50.0;
        }

        public bool HasRotatingBlade()
        {
            return false;
        }

        public List<MacroDefinition> Macros()
        {
            List<MacroDefinition> macroDefinitions = new List<MacroDefinition>();
            return macroDefinitions;
        }
    }
}
