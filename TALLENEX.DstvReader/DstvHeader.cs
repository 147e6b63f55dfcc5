using AC.DSTV.DstvUtility;

namespace AC.DSTV
{
    /// <summary>
    /// The ST block of a DSTV file. Lengths in mm, mitres in degrees.
    /// </summary>
    public class DstvHeader
    {
        public string OrderNumber { get; set; }

        public string DrawingNumber { get; set; }

        public string PhaseNumber { get; set; }

        public string PieceNumber { get; set; }

        public string SteelQuality { get; set; }

        public int Quantity { get; set; }

        public string ProfileName { get; set; }

        public Shape Shape { get; set; }

        public double Length { get; set; }

        public double ProfileHeight { get; set; }

        public double FlangeWidth { get; set; }

        /// <summary>
        /// The one width of the ST block, the same as FlangeWidth.
        /// </summary>
        public double ProfileWidth
        {
            get { return FlangeWidth; }
            set { FlangeWidth = value; }
        }

        public double FlangeThickness { get; set; }

        public double WebThickness { get; set; }

        public double RootRadius { get; set; }

        public double WeightPerMetre { get; set; }

        public double WebStartMitre { get; set; }

        public double WebEndMitre { get; set; }

        public double FlangeStartMitre { get; set; }

        public double FlangeEndMitre { get; set; }
    }
}
