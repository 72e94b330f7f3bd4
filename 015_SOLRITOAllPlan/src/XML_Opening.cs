/*
 * Describes an opening as a rectangle or a circle derived from its outline. SetPolygonBounds
 * chooses the type and size from the point count, EdgesCount and TangentEdges. SetLocal then
 * measures the outline in a frame placed at a given point and turned by a given angle, giving the
 * box center XM, YM and the extents DX, DY in that frame.
 */
using SOLRITO.AllPlan.Contracts;
using SellaVia.Math;
using System;
using System.Collections.Generic;
using System.Drawing;

namespace SOLRITO.AllPlan
{
    [Serializable]
    internal class XML_Opening : IXML_Opening
    {
        private List<PointD> _points = new List<PointD>();
        private PointD _center = new PointD();

        public double Height { get; set; }

        public double Width { get; set; }
        public eTypColumn Typ { get; set; }
        public double Radius { get; set; }

        public List<PointD> Points
        {
            get
            {
                return _points;
            }
            private set
            {
                _points = value;
            }
        }

        public double RotationAngle { get; set; }

        public PointD Center
        {
            get
            {
                return _center;
            }
            private set
            {
                _center = value;
            }
        }

        public double DX { get; private set; }

        public double DY { get; private set; }

        public double XM { get; internal set; }

        public double YM { get; internal set; }

        public int EdgesCount { get; set; }

        public bool TangentEdges { get; set; }

        public void SetPolygonBounds()
        {
            // Five points make a rectangle sized by the outline's bounds. Otherwise, an EdgesCount
            // of five gives a square with side 2 * Radius.
            if (Points.Count == 5)
            {
                Typ = eTypColumn.Rectangle;
                RectangleF rect = (RectangleF)Geo.PolygonBounds(Points);
                Width = rect.Width;
                Height = rect.Height;
            }
            else if (EdgesCount == 5)
            {
                Typ = eTypColumn.Rectangle;
                Width = Radius * 2;
                Height = Width;
            }
            else
            {
                Typ = eTypColumn.Circle;
                if (EdgesCount > 0)
                {
                    // Example: EdgesCount 4 gives tan(π/4) = 1, so a Radius of 100 becomes 100 *
                    // √2 ≈ 141.42.
                    if (TangentEdges)
                    {
                        // Tangent polygon case: the radius to the edges becomes the radius to the corners,
                        // Radius * sqrt(1 + tan²(π / EdgesCount)).
                        double radius = Radius * Math.Sqrt(1 + Math.Pow(Math.Tan(Math.PI / EdgesCount), 2));
                        Radius = radius;
                    }
                }
                else if (Points.Count > 0)
                {
                    // With no edge count, the circle spans the two points farthest apart. All
                    // pairs are compared, the radius becomes half their distance, and Center is
                    // replaced by their midpoint.
                    double maxLength = 0;
                    PointD point1 = null;
                    PointD point2 = null;
                    for (int i = 0; i < Points.Count; i++)
                    {
                        for (int j = i + 1; j < Points.Count; j++)
                        {
                            if (Geo.Distance(Points[i], Points[j]) > maxLength)
                            {
                                maxLength = Geo.Distance(Points[i], Points[j]);
                                point1 = Points[i];
                                point2 = Points[j];
                            }
                        }
                    }
                    Radius = maxLength / 2;
                    Center = Geo.MidPoint(point1, point2);
                }
            }

        }

        public void SetLocal(PointD point, double alpha)
        {
            // Needs at least one point. Each point is shifted by minus point and turned by minus
            // alpha (in radians), and the bounds are taken in that frame. Example: point (0, 0),
            // alpha 0 and corners (10, 20) and (30, 60) give XM 20, YM 40, DX 20 and DY 40.
            double xmin = Math.Cos(alpha) * (_points[0].X - point.X) + Math.Sin(alpha) * (_points[0].Y - point.Y);
            double xmax = xmin;
            double ymax;
            double ymin = ymax = -Math.Sin(alpha) * (_points[0].X - point.X) + Math.Cos(alpha) * (_points[0].Y - point.Y);

            for (int i = 1; i < Points.Count; i++)
            {
                double x = Math.Cos(alpha) * (_points[i].X - point.X) + Math.Sin(alpha) * (_points[i].Y - point.Y);
                if (xmin > x)
                {
                    xmin = x;
                }
                if (xmax < x)
                {
                    xmax = x;
                }

                double y = -Math.Sin(alpha) * (_points[i].X - point.X) + Math.Cos(alpha) * (_points[i].Y - point.Y);
                if (ymin > y)
                {
                    ymin = y;
                }
                if (ymax < y)
                {
                    ymax = y;
                }
            }
            XM = (xmax + xmin) / 2;
            YM = (ymax + ymin) / 2;
            DX = xmax - xmin;
            // Circles report DY as 0, so only DX carries their size.
            DY = Typ.Equals(eTypColumn.Circle) ? 0 : ymax - ymin;
        }
    }
}
