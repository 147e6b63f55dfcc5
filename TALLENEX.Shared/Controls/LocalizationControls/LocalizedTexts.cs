using System.Globalization;
using System.Resources;

namespace TALLENEX.Shared.Controls.LocalizationControls
{
    /// <summary>The texts behind the resource keys of captions, descriptions and enum values (LocalizedTexts.resx).</summary>
    public static class LocalizedTexts
    {
        private static readonly ResourceManager mResources =
            new ResourceManager("TALLENEX.Shared.Controls.LocalizationControls.LocalizedTexts", typeof(LocalizedTexts).Assembly);

        /// <summary>The text for the key in the current UI culture, or null when there is none.</summary>
        public static string GetString(string key)
        {
            return mResources.GetString(key, CultureInfo.CurrentUICulture);
        }

        /// <summary>The text for the key, or the key itself when there is none.</summary>
        public static string GetStringOrKey(string key)
        {
            return GetString(key) ?? key;
        }
    }
}
