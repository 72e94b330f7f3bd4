/*
 * Mutable lattice girder that writes itself as one unindented XML element whose attributes
 * CreateFromXML parses back.
 */
using System.Globalization;
using System.Xml.Linq;
using SellaVia.Math;

namespace Pririra.Contracts
{
    public class LatticeGirder : ILatticeGirder
    {
        public string Name { get; set; }
        public double Length { get; set; }
        public double Height { get; set; }
        public double UpperLoopOfDiagonals { get; set; }
        public Vector2D BasePoint { get; set; } = new Vector2D();
        public Vector2D Direction { get; set; } = new Vector2D(1, 0);
        public bool IsFrontOfColumn { get; set; }
        public bool IsIncludingDiagonals { get; set; }

        public string GetXMLValues()
        {
            CultureInfo ci = CultureInfo.InvariantCulture;
            // R keeps enough digits for the doubles to read back unchanged, and the invariant
            // culture keeps the dot as decimal separator. Booleans are written as true or false,
            // which bool.TryParse accepts. A null Name is written as an empty string and reads
            // back as empty, not null.
            return new XElement("LatticeGirder",
                new XAttribute("Name", Name ?? ""),
                new XAttribute("Length", Length.ToString("R", ci)),
                new XAttribute("Height", Height.ToString("R", ci)),
                new XAttribute("UpperLoopOfDiagonals", UpperLoopOfDiagonals.ToString("R", ci)),
                new XAttribute("X", BasePoint.X.ToString("R", ci)),
                new XAttribute("Y", BasePoint.Y.ToString("R", ci)),
                new XAttribute("DirectionX", Direction.X.ToString("R", ci)),
                new XAttribute("DirectionY", Direction.Y.ToString("R", ci)),
                new XAttribute("IsFrontOfColumn", IsFrontOfColumn),
                new XAttribute("IsIncludingDiagonals", IsIncludingDiagonals))
                .ToString(SaveOptions.DisableFormatting);
        }
    }
}
