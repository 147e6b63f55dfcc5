/*
 * Reports the macro names a machine supports, as strings.
 */
using System.Collections.Generic;

namespace ObteVel.Tools
{
    public interface IMacrosSupported
    {
        List<string> GetListOfMacrosSupported();
    }
}
