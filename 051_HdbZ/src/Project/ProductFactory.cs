using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using HdbZ.Contracts;
using SellaVia.Math;
using SellaVia.Measurement;

namespace HdbZ.Project
{
    /// <summary>
    /// Makes HDB-Z positions. A saved position is rebuilt from its element name, insert point and
    /// direction angle in degrees.
    /// </summary>
    public static class ProductFactory
    {
        /// <summary>The product data beside HdbZ.dll: one row per bar diameter dA.</summary>
        public const string ProductFileName = "HdbZProducts.xml";

        // Slope of the middle leg in the element as 044 places it in space (the 40 degree bends
        // of 052's bar outline turn it to 80 degrees).
        private const double MiddleLegAngle = 80.0;

        private static Dictionary<int, XElement> products;

        /// <summary>
        /// One element of the product named "HDB-Z dA/h/co/cu" (050's SetHdbzName) for the static
        /// height dm in mm, at the origin and pointing along +X. Its insert point is where the
        /// clamping plate holds the two bars; the middle leg spans dm.
        /// </summary>
        public static IHDBZPosition CreateHdbZPosition(string name, double dm)
        {
            int dA = int.Parse(name.Substring(name.IndexOf(' ') + 1).Split('/')[0], CultureInfo.InvariantCulture);
            XElement row;
            if (!Products.TryGetValue(dA, out row))
                throw new ArgumentException(string.Format("{0} holds no HDB-Z product with dA = {1}.", ProductFileName, dA), nameof(name));

            double barDistance = Read(row, "BarDistance");
            double a = Read(row, "a");
            double c = Read(row, "c");
            double anchorDiameter = Read(row, "AnchorDiameter");

            double slope = MiddleLegAngle * System.Math.PI / 180.0;
            double b = dm / System.Math.Sin(slope);
            double halfPlanB = dm / System.Math.Tan(slope) / 2;

            var hdbz = new HdbZ { Name = name, BarDistance = Linear.Create(barDistance, Linear.mm) };
            hdbz.Bar.a = Linear.Create(a, Linear.mm);
            hdbz.Bar.b = Linear.Create(b, Linear.mm);
            hdbz.Bar.c = Linear.Create(c, Linear.mm);
            hdbz.Bar.Diameter = Linear.Create(dA, Linear.mm);
            // 052's bar outline bends with radius 1.5 ds.
            hdbz.Bar.BendingDiameter = Linear.Create(3 * dA, Linear.mm);
            hdbz.Bar.Anchor.Diameter = Linear.Create(anchorDiameter, Linear.mm);
            hdbz.Bar.ConstructionPoints["StartPointPlan"] = new Vector2D(-(c + halfPlanB), 0);
            hdbz.Bar.ConstructionPoints["EndPointPlan"] = new Vector2D(a + halfPlanB, 0);

            // The section points, in the frame 052's section outline of the bar ends in: middle leg
            // rising at 80 degrees, legs c and a falling at 40 degrees, the centre of the second bend
            // (radius 1.5 dA) at (-dA, 0). "6" is the start of leg c, "5" its end at the first bend,
            // and T the centre of the T-piece's cross bar lying on leg c above point 5, on the bar's
            // upper face (half dA over cos 40 degrees above its axis).
            double radius = 1.5 * dA;
            Vector2D firstBend = new Vector2D(-dA, 0) - Direction(170) * (2 * radius) - Direction(80) * (b - 4 * dA);
            Vector2D point5 = firstBend - Direction(130) * radius;
            hdbz.Bar.ConstructionPoints["5"] = point5;
            hdbz.Bar.ConstructionPoints["6"] = point5 + Direction(40) * (c - 2 * dA);
            hdbz.Bar.ConstructionPoints["T"] = point5 + new Vector2D(0, dA / 2.0 / System.Math.Cos(40 * System.Math.PI / 180.0));

            double width = barDistance + anchorDiameter;
            hdbz.Bounds = new RectangleF((float)-(c + halfPlanB), (float)(-width / 2), (float)(a + c + 2 * halfPlanB), (float)width);

            return new HdbZPosition(hdbz, new Vector2D(), new UnitVector2D(1, 0));
        }

        private static Dictionary<int, XElement> Products
        {
            get
            {
                if (products == null)
                {
                    string file = Path.Combine(Path.GetDirectoryName(typeof(ProductFactory).Assembly.Location), ProductFileName);
                    products = XDocument.Load(file).Root.Elements("Product").ToDictionary(n => (int)Read(n, "dA"));
                }
                return products;
            }
        }

        private static Vector2D Direction(double degrees)
        {
            double rad = degrees * System.Math.PI / 180.0;
            return new Vector2D(System.Math.Cos(rad), System.Math.Sin(rad));
        }

        private static double Read(XElement row, string attribute)
        {
            return double.Parse(row.Attribute(attribute).Value, CultureInfo.InvariantCulture);
        }

        public static ISimpleHDBZPosition CreateHdbZPosition(Vector2D insertPoint, double angle, string elementName)
        {
            double rad = angle * Math.PI / 180.0;
            return new SimpleHDBZPosition
            {
                ElementName = elementName,
                InsertPoint = insertPoint,
                Direction = new UnitVector2D(Math.Cos(rad), Math.Sin(rad))
            };
        }

        private class SimpleHDBZPosition : ISimpleHDBZPosition
        {
            public string ElementName { get; set; }

            public Vector2D InsertPoint { get; set; }

            public UnitVector2D Direction { get; set; }

            public int RingNumber { get; set; }

            public int CompareTo(ISimpleHDBZPosition other) => HdbZPosition.Compare(this, other);
        }
    }
}
