using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using SellaVia.Kernel.Serialization;

namespace SellaVia
{
    /// <summary>
    /// The user settings: values by section and key in one profile of an XML file. Until Load is called
    /// values live in memory only; Save writes the loaded file back with all its profiles.
    /// </summary>
    public static class Setting
    {
        private static readonly object s_lock = new object();
        private static XDocument s_document = new XDocument(new XElement("Settings"));
        private static XElement s_profile = NewProfile(s_document, "Default");
        private static string s_file;

        /// <summary>Loads the profile from the file; an empty file name takes HDB.cfg in the user data folder.</summary>
        public static void Load(string file, string profile)
        {
            if (string.IsNullOrEmpty(file))
                file = Path.Combine(Environments.UserDataDirectory, "HDB.cfg");
            lock (s_lock)
            {
                XDocument document = XmlFile.Load(file);
                if (document == null || document.Root == null || document.Root.Name != "Settings")
                    document = new XDocument(new XElement("Settings"));
                s_document = document;
                s_profile = document.Root.Elements("Profile").FirstOrDefault(p => (string)p.Attribute("name") == profile)
                            ?? NewProfile(document, profile);
                s_file = file;
            }
        }

        /// <summary>Writes the settings to the loaded file; without a loaded file nothing is written.</summary>
        public static void Save()
        {
            lock (s_lock)
            {
                if (s_file != null)
                    XmlFile.Save(s_document, s_file);
            }
        }

        /// <summary>The stored text, or defaultValue when the key has no value.</summary>
        public static object GetValue(string section, string key, object defaultValue)
        {
            return Find(section, key) ?? defaultValue;
        }

        /// <summary>The stored value converted to T (enums by name), or defaultValue when absent or not convertible.</summary>
        public static T GetValue<T>(string section, string key, T defaultValue)
        {
            string text = Find(section, key);
            if (text == null)
                return defaultValue;
            try
            {
                Type type = Nullable.GetUnderlyingType(typeof(T)) ?? typeof(T);
                if (type.IsEnum)
                    return (T)Enum.Parse(type, text, true);
                return (T)Convert.ChangeType(text, type, CultureInfo.CurrentCulture);
            }
            catch (Exception ex) when (ex is FormatException || ex is ArgumentException || ex is InvalidCastException || ex is OverflowException)
            {
                return defaultValue;
            }
        }

        public static void SetValue(string section, string key, string value)
        {
            lock (s_lock)
            {
                XElement sectionElement = s_profile.Elements("Section").FirstOrDefault(s => (string)s.Attribute("name") == section);
                if (sectionElement == null)
                    s_profile.Add(sectionElement = new XElement("Section", new XAttribute("name", section)));
                XElement valueElement = sectionElement.Elements("Value").FirstOrDefault(v => (string)v.Attribute("key") == key);
                if (valueElement == null)
                    sectionElement.Add(valueElement = new XElement("Value", new XAttribute("key", key)));
                valueElement.Value = value ?? string.Empty;
            }
        }

        private static string Find(string section, string key)
        {
            lock (s_lock)
            {
                return s_profile.Elements("Section").Where(s => (string)s.Attribute("name") == section)
                    .Elements("Value").Where(v => (string)v.Attribute("key") == key)
                    .Select(v => v.Value).FirstOrDefault();
            }
        }

        private static XElement NewProfile(XDocument document, string name)
        {
            XElement profile = new XElement("Profile", new XAttribute("name", name));
            document.Root.Add(profile);
            return profile;
        }
    }
}
