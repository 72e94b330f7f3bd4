using System;
using System.Globalization;
using System.Linq;
using System.Security;
using System.Xml;

namespace SellaVia
{
    /// <summary>
    /// The element form the data files use for a single value, &lt;Name value="..."/&gt;, written by
    /// ValueString and read back by GetAttributes and ParseEnum.
    /// </summary>
    public static class XML
    {
        /// <summary>One element with the value in its "value" attribute.</summary>
        public static string ValueString(string name, string value)
        {
            return "<" + name.Trim() + " value=\"" + SecurityElement.Escape(ValidChars(value ?? string.Empty)) + "\"/>";
        }

        /// <summary>The attribute converted to T, or defaultValue when the node, the attribute or a valid value is missing.</summary>
        public static T GetAttributes<T>(this XmlNode node, string attribute, T defaultValue)
        {
            XmlAttribute a = node?.Attributes?[attribute];
            if (a == null)
                return defaultValue;
            Type type = Nullable.GetUnderlyingType(typeof(T)) ?? typeof(T);
            try
            {
                if (type.IsEnum)
                    return (T)Enum.Parse(type, a.Value, true);
                return (T)Convert.ChangeType(a.Value, type, CultureInfo.CurrentCulture);
            }
            catch (Exception ex) when (ex is FormatException || ex is ArgumentException || ex is InvalidCastException || ex is OverflowException)
            {
                // Files written under another culture: try the invariant form of numbers.
                try
                {
                    return (T)Convert.ChangeType(a.Value, type, CultureInfo.InvariantCulture);
                }
                catch (Exception)
                {
                    return defaultValue;
                }
            }
        }

        /// <summary>The attribute as a member of the enum T, or defaultValue when it is missing or names no member.</summary>
        public static T ParseEnum<T>(this XmlNode node, string attribute, T defaultValue) where T : struct
        {
            XmlAttribute a = node?.Attributes?[attribute];
            T value;
            if (a != null && Enum.TryParse(a.Value, true, out value) && Enum.IsDefined(typeof(T), value))
                return value;
            return defaultValue;
        }

        /// <summary>
        /// The text without the characters that cannot stand as they are in an XML attribute: markup
        /// characters (&lt; &gt; &amp; " ') and characters XML cannot hold at all.
        /// </summary>
        public static string RemoveNotAllowXMLChars(string text)
        {
            if (string.IsNullOrEmpty(text))
                return text;
            return new string(ValidChars(text).Where(c => "<>&\"'".IndexOf(c) < 0).ToArray());
        }

        private static string ValidChars(string text)
        {
            return new string(text.Where((c, i) => XmlConvert.IsXmlChar(c)
                || (char.IsHighSurrogate(c) && i + 1 < text.Length && char.IsLowSurrogate(text[i + 1]))
                || (char.IsLowSurrogate(c) && i > 0 && char.IsHighSurrogate(text[i - 1]))).ToArray());
        }
    }
}
