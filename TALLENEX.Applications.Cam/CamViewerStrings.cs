/*
 * Holds fixed display names for the cope patterns. Each static property returns the same English
 * literal every time, with no lookup or culture handling.
 */
namespace TALLENEX.Applications.Cam
{
    /// <summary>The names the CAM viewer shows for the cope patterns.</summary>
    public static class CamViewerStrings
    {
        public static string CopeNameCornerNotchSquare { get { return "Corner notch, square"; } }
        public static string CopeNameCornerNotchSquareFullDepth { get { return "Corner notch, square, full depth"; } }
        public static string CopeNameCornerNotchSquarePartialDepth { get { return "Corner notch, square, partial depth"; } }
        public static string CopeNameMidSquareNotch { get { return "Middle notch, square"; } }
        public static string CopeNameG1F03FullDepth { get { return "Centre notch, full depth"; } }
        public static string CopeNameG1F03PartialDepth { get { return "Centre notch, partial depth"; } }
        public static string CopeNameUnknown { get { return "Unknown cut"; } }
    }
}
