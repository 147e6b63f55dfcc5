/*
 * Joins machine parameters, macro tool data and supported macro names, and adds the macro
 * definitions.
 */
using ObteVel.Tools;
using System.Collections.Generic;

namespace ObteVel.Interfaces
{
    public interface IMachineSetUp:IMachineParameters, IMacrosTools,IMacrosSupported
    {
        List<MacroDefinition> Macros();
    }
}
