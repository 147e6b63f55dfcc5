namespace AC.DSTV
{
    /// <summary>
    /// One signing text of the SI block.
    /// </summary>
    public class DstvStamp
    {
        public double X { get; set; }

        public string Text { get; set; }
    }
}
