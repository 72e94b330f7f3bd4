/*
 * Builds a clamping plate as three adjacent rectangles of common height h and widths a, b and c,
 * read in millimetres. Each rectangle extends left and downward from its corner.
 */
using SOLRITO.Contracts.Geometry;
using HdbZ.Project;
using SellaVia.Math;
using SellaVia.Measurement;
using System.Collections.Generic;

namespace HdbZ.Geometry.Section
{
    public class ClampingPlateModel : ContourCollectionGeometrieModel
    {
        public ClampingPlateModel(ClampingPlate clampingPlate)
        {
            this.Contours = this.createContours(clampingPlate);
        }

        private ICollection<IPolygon> createContours(ClampingPlate clampingPlate)
        {
            var res = new List<IPolygon>();

            double w1 = clampingPlate.a.Value(Linear.mm);
            double w2 = clampingPlate.b.Value(Linear.mm);
            double w3 = clampingPlate.c.Value(Linear.mm);
            double h = clampingPlate.Height.Value(Linear.mm);
            double h0 = clampingPlate.h0.Value(Linear.mm);

            // delta places the first rectangle's right edge at w1-OffsetX: with w1=50 and no
            // offsets it spans x 50 to 0, and the next rectangle starts at 0.
            var delta = new Vector2D(w1 - clampingPlate.OffsetX.Value(Linear.mm), - clampingPlate.OffsetY.Value(Linear.mm));
            
            var pt = PolygonFactory.CreateRectangle(new Vector2D() + delta, -w1, -h);
            res.Add(pt);

            var pt2 = PolygonFactory.CreateRectangle(new Vector2D(-w1, 0) + delta, -w2, -h);
            res.Add(pt2);

            var pt3 = PolygonFactory.CreateRectangle(new Vector2D(-(w1+w2), 0) + delta, -w3, -h);
            res.Add(pt3);
            
            return res;
        }
    }
}
