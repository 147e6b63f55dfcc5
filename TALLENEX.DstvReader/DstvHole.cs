namespace AC.DSTV
{
    /// <summary>
    /// One hole of the BO block; X along the length, Y across the face.
    /// </summary>
    public class DstvHole : Location
    {
        public enum HoleType
        {
            Round,
            Slotted
        }

        public HoleType TypeOfHole { get; set; }

        public double X { get; set; }

        public double Y { get; set; }

        public double Diameter { get; set; }

        /// <summary>
        /// A slotted hole's length between the centres of its ends, and its angle in degrees.
        /// </summary>
        public double SlotLength { get; set; }

        public double SlotAngle { get; set; }

        /// <summary>
        /// A hole of diameter 0 is a pop mark.
        /// </summary>
        public bool IsAPopMark()
        {
            return Diameter < 0.001;
        }
    }
}
