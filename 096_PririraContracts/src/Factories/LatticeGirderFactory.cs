/*
 * Rebuilds a lattice girder from the XML written by LatticeGirder.GetXMLValues. Each of the ten
 * attributes must be present and parse. Numbers are read in the invariant culture so they match
 * how they were written.
 */
using System.Globalization;
using System.Xml;
using SellaVia.Math;

namespace Pririra.Contracts.Factories
{
    public static class LatticeGirderFactory
    {
        /// <summary>Reads an element written by LatticeGirder.GetXMLValues; null for any other or incomplete node.</summary>
        public static ILatticeGirder CreateFromXML(XmlNode node)
        {
            // Attributes is null for nodes that are not elements, such as text.
            if (node == null || node.Name != "LatticeGirder" || node.Attributes == null)
                return null;

            string name = node.Attributes["Name"]?.Value;
            // A missing attribute gives null, which TryParse rejects, so the chain stops at the
            // first bad value and returns null.
            if (name == null
                || !TryDouble(node, "Length", out double length)
                || !TryDouble(node, "Height", out double height)
                || !TryDouble(node, "UpperLoopOfDiagonals", out double upperLoop)
                || !TryDouble(node, "X", out double x)
                || !TryDouble(node, "Y", out double y)
                || !TryDouble(node, "DirectionX", out double dx)
                || !TryDouble(node, "DirectionY", out double dy)
                || !bool.TryParse(node.Attributes["IsFrontOfColumn"]?.Value, out bool isFront)
                || !bool.TryParse(node.Attributes["IsIncludingDiagonals"]?.Value, out bool withDiagonals))
                return null;

            return new LatticeGirder
            {
                Name = name,
                Length = length,
                Height = height,
                UpperLoopOfDiagonals = upperLoop,
                BasePoint = new Vector2D(x, y),
                Direction = new Vector2D(dx, dy),
                IsFrontOfColumn = isFront,
                IsIncludingDiagonals = withDiagonals
            };
        }

        /// <summary>
        /// Float allows an exponent such as 1E-05, which the R format can write.
        /// </summary>
        private static bool TryDouble(XmlNode node, string attribute, out double value) =>
            double.TryParse(node.Attributes[attribute]?.Value, NumberStyles.Float, CultureInfo.InvariantCulture, out value);
    }
}
