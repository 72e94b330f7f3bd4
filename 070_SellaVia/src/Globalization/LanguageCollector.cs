using System;
using System.Drawing;
using System.Globalization;
using System.Linq;

namespace SellaVia.Globalization
{
    /// <summary>A culture with the name to show for it.</summary>
    public class CultureInfoDisplayItem
    {
        public CultureInfoDisplayItem(CultureInfo cultureInfo, string displayName)
        {
            CultureInfo = cultureInfo;
            DisplayName = displayName;
        }

        public CultureInfo CultureInfo { get; }

        public string DisplayName { get; }
    }

    /// <summary>Lists the cultures the system knows, for language choosers.</summary>
    public class LanguageCollector
    {
        /// <summary>How a language is named in the list.</summary>
        public enum LanguageNameDisplay
        {
            /// <summary>In the language itself ("Deutsch (Deutschland)").</summary>
            Native,
            /// <summary>In the program's own (the framework's) language ("German (Germany)").</summary>
            InOwnLanguage
        }

        /// <summary>All specific and neutral cultures, sorted by the shown name.</summary>
        public CultureInfoDisplayItem[] GetLanguages(LanguageNameDisplay display, out int count)
        {
            CultureInfoDisplayItem[] items = CultureInfo.GetCultures(CultureTypes.NeutralCultures | CultureTypes.SpecificCultures)
                .Where(c => !string.IsNullOrEmpty(c.Name))
                .Select(c => new CultureInfoDisplayItem(c, display == LanguageNameDisplay.Native ? c.NativeName : c.DisplayName))
                .OrderBy(i => i.DisplayName, StringComparer.CurrentCultureIgnoreCase)
                .ToArray();
            count = items.Length;
            return items;
        }

        /// <summary>The national flag of the culture's country; null, as no flag images ship with the program.</summary>
        public Image GetNationalFlag(CultureInfo culture)
        {
            return null;
        }
    }
}
