/*
 * Provides property-grid category, caption and description attributes that hold a resource key and
 * show whatever LocalizedTexts.GetStringOrKey returns for it. The category follows
 * CategoryAttribute's own localization hook; the caption and description override the text
 * getters.
 */
using System;
using System.ComponentModel;
using TALLENEX.Shared.Controls.LocalizationControls;

namespace TALLENEX.Shared.StruCad
{
    /// <summary>A property grid category given by a resource key.</summary>
    [AttributeUsage(AttributeTargets.All)]
    public class LocalizedCategoryAttribute : CategoryAttribute
    {
        public LocalizedCategoryAttribute(string resourceKey)
            : base(resourceKey)
        {
        }

        /// <summary>
        /// CategoryAttribute calls this at most once, on the first read of Category, and keeps the
        /// answer (keeping the key when it is null). A language change after that read is therefore
        /// not shown in the category.
        /// </summary>
        protected override string GetLocalizedString(string value)
        {
            return LocalizedTexts.GetStringOrKey(value);
        }
    }

    /// <summary>A property grid caption given by a resource key.</summary>
    [AttributeUsage(AttributeTargets.All)]
    public class LocalizedDisplayNameAttribute : DisplayNameAttribute
    {
        private readonly string mResourceKey;

        public LocalizedDisplayNameAttribute(string resourceKey)
        {
            mResourceKey = resourceKey;
        }

        public override string DisplayName
        {
            // This is looked up again on every read, unlike the category, so the caption follows
            // the current resources.
            get { return LocalizedTexts.GetStringOrKey(mResourceKey); }
        }
    }

    /// <summary>A property grid description given by a resource key.</summary>
    [AttributeUsage(AttributeTargets.All)]
    public class LocalizedDescriptionAttribute : DescriptionAttribute
    {
        private readonly string mResourceKey;

        public LocalizedDescriptionAttribute(string resourceKey)
        {
            mResourceKey = resourceKey;
        }

        public override string Description
        {
            get { return LocalizedTexts.GetStringOrKey(mResourceKey); }
        }
    }
}
