using System;
using System.ComponentModel;
using System.Reflection;

namespace ObteVel.Helper
{
    /// <summary>
    /// Extending methods to enums
    /// </summary>
    public static class EnumEx
    {
        /// <summary>
        /// Gets a value from the description of the enum selected
        /// </summary>
        /// <typeparam name="T">
        /// Type of the enum
        /// </typeparam>
        /// <param name="description">
        /// The description to find
        /// </param>
        /// <returns>the enum value matching the description, falling back to the value name</returns>
        public static T GetValueFromDescription<T>(this string description)
        {
            Type type = typeof(T);
            if (!type.IsEnum)
            {
                throw new InvalidOperationException();
            }

            // A field that has a Description attribute matches only on that text. Its member name
            // is not checked.
            foreach (FieldInfo field in type.GetFields())
            {
                if (Attribute.GetCustomAttribute(field,
                    typeof(DescriptionAttribute)) is DescriptionAttribute attribute)
                {
                    if (attribute.Description == description)
                    {
                        return (T)field.GetValue(null);
                    }
                }
                else
                {
                    if (field.Name == description)
                    {
                        return (T)field.GetValue(null);
                    }
                }
            }

            // Throws when neither a description nor a name matches, instead of returning a default
            // value.
            throw new ArgumentException("Not found.", nameof(description));
        }
    }
}
