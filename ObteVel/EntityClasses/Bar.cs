/*
 * Pairs a bar header with a list of piece data, both created empty rather than null.
 */
using AC.StruCam;
using System.Collections.Generic;

namespace ObteVel.EntityClasses
{
    public class Bar
    {
        public BarHeader BarHeader { get; set; }
        public List<PieceBarData> Pieces { get; set; }

        public Bar()
        {
            BarHeader = new BarHeader();
            Pieces = new List<PieceBarData>();
        }
    }

}
