using System;
using System.Collections;
using System.Reflection;
using System.Xml.Linq;
using SellaVia.Kernel.Serialization;

namespace SellaVia.ExceptionHandling
{
    /// <summary>An exception with its inner exceptions and Data entries, for the error dialog and the XML file.</summary>
    public class ExceptionInfo
    {
        private readonly XElement m_info;

        public ExceptionInfo(Exception exception)
        {
            Assembly entry = Assembly.GetEntryAssembly();
            m_info = new XElement("ExceptionInfo",
                new XAttribute("Time", DateTime.Now.ToString("s")),
                new XAttribute("Program", entry?.GetName().Name ?? string.Empty),
                new XAttribute("Version", entry?.GetName().Version?.ToString() ?? string.Empty),
                new XAttribute("OS", Environment.OSVersion.VersionString),
                ToElement(exception));
        }

        /// <summary>Writes the information as an XML file.</summary>
        public void Save(string file)
        {
            XmlFile.Save(new XDocument(m_info), file);
        }

        public override string ToString()
        {
            return m_info.ToString();
        }

        private static XElement ToElement(Exception exception)
        {
            if (exception == null)
                return null;
            XElement element = new XElement("Exception",
                new XAttribute("Type", exception.GetType().FullName),
                new XElement("Message", exception.Message),
                new XElement("Source", exception.Source ?? string.Empty),
                new XElement("StackTrace", exception.StackTrace ?? string.Empty));
            foreach (DictionaryEntry entry in exception.Data)
                element.Add(new XElement("Data", new XAttribute("Key", entry.Key?.ToString() ?? string.Empty), entry.Value?.ToString() ?? string.Empty));
            element.Add(ToElement(exception.InnerException));
            return element;
        }
    }
}
