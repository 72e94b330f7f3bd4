/*
 * Builds a schematic plan of a bar as five line polygons: two edges on each side of the X axis and
 * a connecting line along X = 0. construct reads the bar's start and end construction points
 * divided by 10. The position constructor then rotates and moves the finished lines into place.
 */
using System.Drawing;
using HdbZ.Geometry;
using HdbZ.Project;
using SellaVia.Math;
using _Linear = SellaVia.Measurement.Linear;

namespace HdbZ.Geometry.Plan
{
    public class SchematicPlan : ContourCollectionGeometrieModel
    {
        /// <summary>
        /// Must be assigned before construct runs, since construct reads Bar and BarDistance from
        /// it.
        /// </summary>
        private Contracts.IHDBZ hdbz = null;

        public SchematicPlan(HdbZ.Project.HdbZ hdbz)
        {
            this.hdbz = hdbz;
            RectangleF bounds = hdbz.Bounds.Scale(0.1f);
            construct(hdbz.Bar.Diameter.get_Value(_Linear.cm), bounds);
        }

        public SchematicPlan(Contracts.IHDBZ hdbz)
        {
            this.hdbz = hdbz;
            RectangleF bounds = hdbz.Bounds.Scale(0.1f);
            construct(hdbz.Bar.Diameter.get_Value(_Linear.cm), bounds);
        }

        public SchematicPlan(Contracts.IHDBZPosition position)
            : this(position.Element)
        {
            // Each point is rotated by the direction angle before the scaled insert point is
            // added, so the rotation is about the element's own origin.
            Vector2D move = position.InsertPoint * 0.1;
            foreach (var polygon in Contours)
            {
                foreach (var point in polygon.Points)
                {
                    point.Rotate(position.Direction.Angle);
                    point.Translate(move.X, move.Y);
                }
            }
            BoundingPolygon = position.BoundsContur.ToArray();
        }

        public Vector2D[] BoundingPolygon { get; set; }
 
        private void construct(double diameter, RectangleF bounds)
        {
            Vector2D sp = new Vector2D(hdbz.Bar.ConstructionPoints["StartPointPlan"]) / 10;
            Vector2D ep = new Vector2D(hdbz.Bar.ConstructionPoints["EndPointPlan"]) / 10;

            Vector2D normal = (Vector2D)(ep - sp).Normal * diameter / 2;

            sp.Y += hdbz.BarDistance.get_Value(_Linear.cm) / 2;
            ep.Y += hdbz.BarDistance.get_Value(_Linear.cm) / 2;

            Contours.Add(new Polygon() { Points = { (sp-normal), (ep-normal) } });
            Polygon p1 = new Polygon() { Points = { (sp+normal), (ep+normal) } };
            // pc1 is the value MathPlus.Interpolation yields for edge p1 at 0, placed on X = 0.
            // pc2 does the same for p2, and c1 joins the two.
            Vector2D pc1 = new Vector2D(0, MathPlus.Interpolation(p1.Points[0].X, p1.Points[0].Y, p1.Points[1].X, p1.Points[1].Y, 0));
            Contours.Add(p1);
                                    
            // Negating Y of both ends and X of the normal mirrors across the X axis with the
            // normal's sign flipped, so p2 mirrors edge p1 and the next polygon mirrors the first.
            sp.Y *= -1; ep.Y *= -1; normal.X *= -1;
            Polygon p2 = new Polygon() { Points = { (sp-normal), (ep-normal) } };
            Vector2D pc2 = new Vector2D(0, MathPlus.Interpolation(p2.Points[0].X, p2.Points[0].Y, p2.Points[1].X, p2.Points[1].Y, 0));
            Contours.Add(p2);
            Contours.Add(new Polygon() { Points = { (sp+normal), (ep+normal) } });

            Polygon c1 = new Polygon() { Points = { pc1, pc2 } };

            Contours.Add(c1);
        }
    }


}
