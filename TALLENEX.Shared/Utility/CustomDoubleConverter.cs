using System;
using System.ComponentModel;
using System.Globalization;

namespace TALLENEX.Shared.Utility
{
    /// <summary>Shows a double with at most three decimals; reads it in the current culture.</summary>
    public class CustomDoubleConverter : DoubleConverter
    {
        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            if (destinationType == typeof(string) && value is double)
                return ((double)value).ToString("0.###", culture ?? CultureInfo.CurrentCulture);
            return base.ConvertTo(context, culture, value, destinationType);
        }
    }
}
