/*
 * Converters let a property grid show enum values and booleans as localized texts and read those
 * texts back. Each conversion looks the text up through LocalizedTexts at that moment. Input that
 * matches no text falls through to the base EnumConverter or BooleanConverter, so plain member
 * names or True/False are still read.
 */
using System;
using System.ComponentModel;
using System.Globalization;
using TALLENEX.Shared.Controls.LocalizationControls;

namespace TALLENEX.Shared.StruCad
{
    /// <summary>Shows each enum value by its text under the key "EnumType_Value" (the value's name when there is none).</summary>
    public class LocalizedEnumTypeConverter : EnumConverter
    {
        public LocalizedEnumTypeConverter(Type type)
            : base(type)
        {
        }

        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            // The exact type check sends integers and values of other enums to the base converter.
            // For a hypothetical enum Sides, the value Left uses the key "Sides_Left"; when
            // GetString gives null, "Left" is shown.
            if (destinationType == typeof(string) && value != null && value.GetType() == EnumType)
                return LocalizedTexts.GetString(Key(value)) ?? value.ToString();
            return base.ConvertTo(context, culture, value, destinationType);
        }

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            string text = value as string;
            if (text != null)
            {
                // The comparison is exact and case-sensitive. A value without a text never matches
                // a non-null string. If two values share a text, the first returned by
                // Enum.GetValues wins.
                foreach (object enumValue in Enum.GetValues(EnumType))
                {
                    if (text == LocalizedTexts.GetString(Key(enumValue)))
                        return enumValue;
                }
            }
            return base.ConvertFrom(context, culture, value);
        }

        private string Key(object value)
        {
            // Enum.GetName gives null for a value with no named member, such as a flags
            // combination; the key then ends in "_", as in "Sides_".
            return EnumType.Name + "_" + Enum.GetName(EnumType, value);
        }
    }

    /// <summary>Shows a boolean as the texts of "YesCaption" and "NoCaption".</summary>
    public class YesNoLocalizedBooleanTypeConverter : BooleanConverter
    {
        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            if (destinationType == typeof(string) && value is bool)
                return LocalizedTexts.GetStringOrKey((bool)value ? "YesCaption" : "NoCaption");
            return base.ConvertTo(context, culture, value, destinationType);
        }

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            string text = value as string;
            // The yes text is tested first, so if both captions resolve to the same text, it reads
            // back as true.
            if (text == LocalizedTexts.GetStringOrKey("YesCaption"))
                return true;
            if (text == LocalizedTexts.GetStringOrKey("NoCaption"))
                return false;
            return base.ConvertFrom(context, culture, value);
        }
    }
}
