/*
 * Describes a macro by name, group code and notching tool, with a settable string list in
 * KeyExtremetityParameters.
 */
using System.Collections.Generic;

namespace ObteVel.Interfaces
{
    public interface IMacroDefinition
    {
        string MacroName { get; }
        int GroupCode { get; }
        NotchingTool Tool { get; }
        List<string> KeyExtremetityParameters { get; set; }
    }
}
