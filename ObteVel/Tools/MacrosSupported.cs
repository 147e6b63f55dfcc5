/*
 * Returns a fixed list of six macro names that is not read from any file. Each call builds a new
 * list, so a caller that changes one result does not affect later calls.
 */
using System.Collections.Generic;

namespace ObteVel.Tools
{
    internal class MacrosSupported : IMacrosSupported
    {
        public List<string> GetListOfMacrosSupported()
        {
           var macrosList = new List<string>()
                             {
                                 "NLI01",
                                 "NLF01",
                                 "NRI01",
                                 "NRF01",
                                 "NDI01",
                                 "NDF01",
                             };

            return macrosList;
        }
    }
}
