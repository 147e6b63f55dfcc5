/*
 * Supplies a fixed machine setup for all four interfaces. Each face getter returns a new ToolSet
 * for its face, the vice is at the top, the rectangular tool is 50 wide, and there is no rotating
 * blade, supported macro or macro definition.
 */
using System.Collections.Generic;
using AC.StruCam;
using ObteVel.EntityClasses;

using ObteVel.Enums;
using ObteVel.Interfaces;
using ObteVel.Tools;

namespace ObteVel
{
    public class MachineParameters : IMachineSetUp, IMachineParameters, IMacrosSupported, IMacrosTools
    {
        public ToolSet GetWebToolSet()
        {
            return new ToolSet(AlsavanFace.C);
        }

        public ToolSet GetTopFlangeToolSet()
        {
            return new ToolSet(AlsavanFace.A);
        }

        public ToolSet GetBottomFlangeToolSet()
        {
            return new ToolSet(AlsavanFace.B);
        }

        public ToolSet GetRearWebToolSet()
        {
            return new ToolSet(AlsavanFace.D);
        }

        public StationaryVice GetStationaryVicePosition()
        {
            return StationaryVice.Top;
        }

        /// <summary>
        /// With this empty list, MacroFixUp's support check fails for any bar holding a macro, so
        /// the spacing it computes for that bar is 0.
        /// </summary>
        public List<string> GetListOfMacrosSupported()
        {
            return new List<string>();
        }

        public double RectangularToolWidth()
        {
            return 50.0;
        }

        public bool HasRotatingBlade()
        {
            return false;
        }

        public List<MacroDefinition> Macros()
        {
            return new List<MacroDefinition>();
        }
    }
}
