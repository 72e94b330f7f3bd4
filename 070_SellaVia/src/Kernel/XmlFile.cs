using System.IO;
using System.Xml.Linq;

namespace SellaVia.Kernel.Serialization
{
    /// <summary>Reads and writes the XML files of the framework (settings, exception info, consent data).</summary>
    public static class XmlFile
    {
        /// <summary>The document in the file, or null when the file does not exist.</summary>
        public static XDocument Load(string file)
        {
            return File.Exists(file) ? XDocument.Load(file) : null;
        }

        /// <summary>Writes the document, creating the folder when needed.</summary>
        public static void Save(XDocument document, string file)
        {
            string dir = Path.GetDirectoryName(Path.GetFullPath(file));
            Directory.CreateDirectory(dir);
            document.Save(file);
        }
    }
}
