using System.Collections.Generic;

namespace ObteVel.EntityClasses
{
    /// <summary>
    /// Holds The information from a line parsed
    /// </summary>
    public class AlsavanData
    {
        /// <summary>
        /// Gets and Sets the Bar from a single Line
        /// </summary>
        public Bar Bar { get; set; }
        /// <summary>
        /// Gets and Sets the Pieces
        /// </summary>
        public List<AlsavanPiece> Pieces { get; set; }
        /// <summary>
        /// Gets and Sets the Material
        /// </summary>
        public Material Material { get; set; }
        /// <summary>
        /// Gets and Sets the Profile
        /// </summary>
        public AlsavanProfile Profile { get; set; }

        /// <summary>
        /// Creates a new instance of Alsavan Date
        /// </summary>
        public AlsavanData()
        {
            // Every part starts non-null, so consumers can iterate Pieces and write Material
            // without null checks.
            Bar = new Bar();
            Pieces = new List<AlsavanPiece>();
            Material = new Material();
            Profile = new AlsavanProfile();
        }
    }
}
