/*
 * Holds one piece read from a DSTV file; the constructor creates the header and all three lists,
 * so a reader can add to them without null checks, and only the header can be replaced from
 * outside.
 */
using System.Collections.Generic;

namespace AC.DSTV
{
    /// <summary>
    /// One piece read from a DSTV file.
    /// </summary>
    public class DstvData
    {
        public DstvData()
        {
            Header = new DstvHeader();
            Holes = new List<DstvHole>();
            MarkContours = new List<DstvScribeContour>();
            StampLists = new List<DstvStamp>();
        }

        public DstvHeader Header { get; set; }

        public List<DstvHole> Holes { get; private set; }

        public List<DstvScribeContour> MarkContours { get; private set; }

        public List<DstvStamp> StampLists { get; private set; }
    }
}
