/*
 * Collects everything gathered for one piece: header, material, profile, mark, holes, macros and
 * scribe data. The constructor fills every property with a new object or empty list. Callers can
 * then add to the lists straight away without null checks, unless a setter later replaces one with
 * null.
 */
using AC.StruCam;
using System.Collections.Generic;

namespace ObteVel.EntityClasses
{
    public class AlsavanPiece
    {
        #region Properties
        public List<AlsavanMacro> Macros { get; set; }

        public Material Material { get; set; }

        public PieceHeader Header { get; set; }

        public List<FeniceHole> HoleList { get; set; }

        public AlsavanProfile Profile { get; set; }

        public FeniceMark Mark { get; set; }

        public List<AlsavanScribeData> ScribeData { get; set; }

        #endregion Properties

        #region Constructor

        public AlsavanPiece()
        {
            Initialise();
        }

        private void Initialise()
        {
            Header = new PieceHeader();
            HoleList = new List<FeniceHole>();
            Material = new Material();
            Mark = new FeniceMark();
            Macros = new List<AlsavanMacro>();
            Profile = new AlsavanProfile();
            ScribeData = new List<AlsavanScribeData>();
        }

        #endregion Constructor

    }
}
