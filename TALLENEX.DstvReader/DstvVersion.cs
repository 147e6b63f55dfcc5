using System;

namespace TALLENEX.DstvReader
{
    /// <summary>
    /// Version of the DSTV format.
    /// </summary>
    public enum DstvVersion
    {
        /// <summary>
        /// Version 1990.
        /// </summary>
        Standard1990,
        /// <summary>
        /// Version 1998.
        /// </summary>
        Standard1998
    }
}
