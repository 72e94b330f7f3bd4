/*
 * Builds the outline of a clamping plate from its dimensions, angle and radius. createContour
 * traces one half from the origin through two sampled arcs, then mirrors that half across the X
 * axis. createPolygon copies the points into the Polygon that the constructor stores as Contour.
 */
using System.Collections.Generic;
using System;
using System.Linq;
using SellaVia.Math;
using System.Windows.Media;
using SOLRITO.Contracts.Geometry;
using _Linear = SellaVia.Measurement.Linear;
using _Angular = SellaVia.Measurement.Degree;

namespace HdbZ.Geometry.Plan
{
    public class ClampingPlateModel : ContourGeometryModel
    {
        public ClampingPlateModel(HdbZ.Project.ClampingPlate clampingPlate)
        {
            Contour = createPolygon(clampingPlate);
        }

        private List<Vector2D> createContour(HdbZ.Project.ClampingPlate geometry)
        {
            List<Vector2D> Points = new List<Vector2D>();

            // phi is in radians for Math.Tan and Math.Cos below, while both arc loops read the
            // same angle in degrees.
            double phi = geometry.Angle.get_Value(_Angular.RAD);
                    
            //Aufmaße
            Vector2D a = new Vector2D(geometry.a.get_Value(_Linear.mm), 0);
            Vector2D b = new Vector2D(geometry.b.get_Value(_Linear.mm), 0);
            Vector2D c = new Vector2D(geometry.c.get_Value(_Linear.mm), 0);
            Vector2D d = new Vector2D(0, geometry.d.get_Value(_Linear.mm));
            Vector2D e = new Vector2D(0, geometry.e.get_Value(_Linear.mm));
            Vector2D f = new Vector2D(0, geometry.f.get_Value(_Linear.mm));
            Vector2D g = new Vector2D(0, geometry.g.get_Value(_Linear.mm));
            Vector2D h = new Vector2D(0, geometry.h.get_Value(_Linear.mm));
            Vector2D i = new Vector2D(0, geometry.i.get_Value(_Linear.mm));

            double r = geometry.Radius.get_Value(_Linear.mm);

            // For example, d = 30, a = 20, r = 5 and phi = 0 give side1y = 30 - 5 + 0 - 0 = 25. A
            // positive angle adds (a - r)·tan(phi) and subtracts r - r·cos(phi), while side2y uses
            // g and c and subtracts the tan term instead.
            double side1y = d.Y - r + (a.X - r) * Math.Tan(phi) - (r - r * Math.Cos(phi));
            double side2y = g.Y - r - (c.X - r) * Math.Tan(phi) - (r - r * Math.Cos(phi));

            Vector2D side1 = new Vector2D(0, side1y);
            Vector2D side2 = new Vector2D(0, side2y);

            Vector2D mid1 = (h / -2) - g - c + side2 + new Vector2D(r, 0);
            Vector2D mid2 = (h / -2) - g - c - b + side1 - new Vector2D(r, 0);

            Points.Add(new Vector2D());
            Points.Add(h / -2);

            // Angles step by 10 and are clamped to 180, which the condition excludes. With an
            // angle of 15 the arc gets points at 105, 115, ..., 175, and with an angle of 90 or
            // more no arc point is added.
            for (double val = 90 + geometry.Angle.get_Value(_Angular.DEG); val < 180d; val = Math.Min(val + 10, 180))
            {
                Vector2D temp2 = new Vector2D(r, 0);
                temp2.Rotate(val);
                Points.Add(mid1 + temp2);
            };

            Points.Add(h / -2 - g - c);
            Points.Add(Points[Points.Count - 1] - b);
            Points.Add(Points[Points.Count - 1] + side1);

            // Same sampling from 0 up to, but not including, 90 plus the angle: with 15 the points
            // lie at 0, 10, ..., 100.
            for (double val = 0; val < 90 + geometry.Angle.get_Value(_Angular.DEG); val = Math.Min(val + 10, 90 + geometry.Angle.get_Value(_Angular.DEG)))
            {
                Vector2D temp2 = new Vector2D(r, 0);
                temp2.Rotate(val);
                Points.Add(mid2 + temp2);
            };

            Points.Add(e / -2 - a - b - c);

            // The points are appended in reverse order with Y negated, which mirrors the half
            // across the X axis and walks back to the origin, so the list forms one continuous
            // outline.
            var reversed = new List<Vector2D>();

            foreach (var p in Points.Reverse<Vector2D>())
            {
                reversed.Add(new Vector2D(p.X, -p.Y));
            }

            Points.AddRange(reversed);

            var translateMatrix = new Matrix(1, 0, 0, 1, 0, 0);
            translateMatrix.Translate(b.X + c.X + geometry.OffsetX.get_Value(_Linear.mm), 0);
            foreach (var point in Points) 
            {
                translateMatrix.TransformVector2D(point);
            }

            return Points;
        }

        private IPolygon createPolygon(HdbZ.Project.ClampingPlate clampingPlate)
        {
            Polygon polygon = new Polygon();

            List<Vector2D> kontur = createContour(clampingPlate);

            polygon.Points.AddRange(kontur);
            return polygon;
        }
    }
}
