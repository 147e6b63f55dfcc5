namespace TALLENEX.DstvReader
{
    /// <summary>
    /// Can be set to the bottom of a square hole, or to the centre of the hole.
    /// </summary>
    public enum SquareHoleLocation
    {
        /// <summary>
        /// Centre of the square hole.
        /// </summary>
        Centre,
        /// <summary>
        /// The bottom of the square hole.
        /// </summary>
        Bottom
    }
}
