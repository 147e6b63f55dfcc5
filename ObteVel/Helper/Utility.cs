/*
 * Turns an enum value into text, giving its Description attribute when the field has one and
 * otherwise the value's own name.
 */
using System;
using System.Reflection;
using System.ComponentModel;

namespace ObteVel.Helper
{
    static class Utility
    {
        public static string GetDescription(this Enum value)
        {
            var fieldInfo = value.GetType().GetField(value.ToString());

            var attribute = (DescriptionAttribute)Attribute.GetCustomAttribute(fieldInfo, typeof(DescriptionAttribute));

            if (attribute != null)
            {
                return attribute.Description;
            }

            return value.ToString();
        }
    }
}
