namespace AC.DSTV
{
    /// <summary>
    /// An entry placed on one face of the piece.
    /// </summary>
    public class Location
    {
        public Face Face { get; set; }
    }
}
