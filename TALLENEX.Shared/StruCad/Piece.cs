namespace TALLENEX.Shared.StruCad
{
    /// <summary>A piece of the model: its section.</summary>
    public class Piece
    {
        public Piece(Section section)
        {
            Section = section;
        }

        public Section Section { get; private set; }
    }

    /// <summary>The cross-section sizes of a piece, in millimetres.</summary>
    public class Section
    {
        /// <summary>Overall depth (height of the web side).</summary>
        public double Depth { get; set; }

        /// <summary>Overall width (flange width).</summary>
        public double Width { get; set; }

        public double FlangeThickness { get; set; }

        public double WebThickness { get; set; }
    }
}
