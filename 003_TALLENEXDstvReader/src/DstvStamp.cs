namespace AC.DSTV
{
    /// <summary>
    /// One signing text of the SI block.
    /// </summary>
    public class DstvStamp : Location
    {
        public double X { get; set; }

        public double Y { get; set; }

        public string Text { get; set; }
    }
}
