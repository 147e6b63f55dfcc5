/*
 * Holds a length always in millimetres and supplies the type converter a property grid uses for
 * it. LengthConverter changes units only at the display edge. It uses inches with a trailing
 * double quote when the edited object reports Inches through IUnitsProvider, and millimetres
 * otherwise.
 */
using System;
using System.ComponentModel;
using System.Globalization;

namespace TALLENEX.Shared.Utility
{
    /// <summary>A length in millimetres; converts to and from double.</summary>
    [TypeConverter(typeof(LengthConverter))]
    public struct Length
    {
        private readonly double mMillimetres;

        public Length(double millimetres)
        {
            mMillimetres = millimetres;
        }

        /// <summary>
        /// With these two implicit conversions, a Length and a double stand in for each other with
        /// no unit change.
        /// </summary>
        public static implicit operator double(Length length) { return length.mMillimetres; }
        public static implicit operator Length(double millimetres) { return new Length(millimetres); }

        public override string ToString()
        {
            return mMillimetres.ToString(CultureInfo.CurrentCulture);
        }
    }

    /// <summary>Shows and reads a Length in the units of the IUnitsProvider being edited (millimetres otherwise).</summary>
    public class LengthConverter : TypeConverter
    {
        private const double MillimetresPerInch = 25.4;

        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
        {
            return sourceType == typeof(string) || base.CanConvertFrom(context, sourceType);
        }

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            string text = value as string;
            if (text == null)
                return base.ConvertFrom(context, culture, value);
            // Spaces and any trailing quote marks are trimmed, so "2.5\"" and "2.5" both parse. In
            // inches mode, 2.5 becomes 63.5 mm. Text that is not a number makes double.Parse throw
            // FormatException.
            double number = double.Parse(text.Trim().TrimEnd('"'), NumberStyles.Float, culture ?? CultureInfo.CurrentCulture);
            return new Length(InInches(context) ? number * MillimetresPerInch : number);
        }

        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            if (destinationType == typeof(string) && value is Length)
            {
                double number = (Length)value;
                if (InInches(context))
                    return (number / MillimetresPerInch).ToString("0.####", culture ?? CultureInfo.CurrentCulture) + "\"";
                return number.ToString("0.###", culture ?? CultureInfo.CurrentCulture);
            }
            return base.ConvertTo(context, culture, value, destinationType);
        }

        private static bool InInches(ITypeDescriptorContext context)
        {
            // A null context, or an instance that is not an IUnitsProvider, gives millimetres.
            IUnitsProvider provider = context == null ? null : context.Instance as IUnitsProvider;
            return provider != null && provider.Units == UnitsOfMeasurement.Inches;
        }
    }
}
