/*
 * Looks up article numbers in an XML list embedded in the assembly, which is read once per
 * instance when it is constructed; each lookup scans the ARTICEL entries in order.
 */
using System;
using System.Xml.Linq;

namespace SOLRITO.AllPlan
{
    class ArticleNumber
    {
        private const string RESOURCE_STREAM_NAME = "HDB.AllPlan.HDBART.CFG";
        private XDocument xDoc;

        public ArticleNumber()
        {
            xDoc = XDocument.Load(this.GetType().Assembly.GetManifestResourceStream(RESOURCE_STREAM_NAME));
        }

        public string Get_ArticleNumber(string typ)
        {
            if (System.Text.RegularExpressions.Regex.IsMatch(typ, "\\(.*\\)")) { return string.Empty; }

            foreach (XElement item in xDoc.Document.Descendants("ARCTICEL_LIST").Descendants("ARTICEL"))
            {
                // Each name attribute is a regular expression matched anywhere in typ; the first
                // match returns its Nr, and no match returns an empty string.
                if (System.Text.RegularExpressions.Regex.IsMatch(typ, item.Attribute("name").Value))
                {
                    return item.Attribute("Nr").Value;
                }
            }

            return string.Empty;
        }
    }
}
