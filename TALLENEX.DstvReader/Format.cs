using System.Globalization;

namespace AC.StruCam
{
    public static class Format
    {
        /// <summary>
        /// Fixed-point text of value with the given decimals, no exponent, invariant culture,
        /// padded on the left with pad to at least width characters.
        /// </summary>
        public static string DblToString(double value, int width, char pad, int decimals)
        {
            string text = value.ToString("F" + decimals, CultureInfo.InvariantCulture);
            return text.PadLeft(width, pad);
        }
    }
}
