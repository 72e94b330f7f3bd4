/*
 * Abstract base for slab plan strategies around a column model. Create stores six times the
 * model's dm and lets the subclass build the slab outline. It then adds a contour and an inner
 * shadow polygon for every rectangular or circular opening that is not virtual, placed at the
 * opening's Center.
 */
using SOLRITO.Contracts.Geometry;
using SellaVia.Math;
using System;
using System.Linq;
using System.Windows;
using System.Windows.Media;

namespace SOLRITO.Geometry
{
    internal abstract class SlabBaseStrategy
    {
        protected IColumnGeometryModel m_GeometryModel;

        /// <summary>
        /// Holds six times dm and is recomputed at the start of every Create, so a value set
        /// through dm_x_6 only lasts until the next Create call.
        /// </summary>
        protected double m_dm_x_6;

        public double dm_x_6
        {
            get
            {
                return m_dm_x_6;
            }
            set
            {
                m_dm_x_6 = value;
            }
        }
        protected abstract ISlabPlanGeometry CreateGeometry();
        protected int _minHeight = -25;
        protected int _maxHeight = 25;
        protected int _slicesLength = 100;
        public SlabBaseStrategy(IColumnGeometryModel geometryModel)
        {
            m_GeometryModel = geometryModel;
        }

        public ISlabPlanGeometry Create()
        {
            // Set before CreateGeometry, so a subclass reading dm_x_6 gets the value for this
            // model. A dm of 220 gives 1320.
            m_dm_x_6 = 6 * m_GeometryModel.dm;
            var geo = CreateGeometry() as SlabPlanGeometry;
            // Openings are appended after the subclass outline, in the model's Openings order. For
            // models built by GeometryModelStrategy_HDB that puts circular openings first.
            CreateOpeningsGeometries(geo);
            return geo;
        }

        private void CreateOpeningsGeometries(SlabPlanGeometry geo)
        {
            // Openings of type Virtual are not drawn.
            foreach (var opening in m_GeometryModel.Openings.Where(n => n.OpeningType != EOpeningType.Virtual))
            {
                switch (opening.Shape)
                {
                    case EOpeningShape.Rectangular:
                        CreateRectangularOpeningGeometry(geo, opening);
                        break;

                    case EOpeningShape.Circular:
                        CreateCriclarOpeningGeometry(geo, opening);
                        break;

                    default:
                        break;
                }
            }
        }

        private void CreateCriclarOpeningGeometry(SlabPlanGeometry slabGeo, IOpeningModel opening)
        {
            var openingGeo = new OpeningPlanGeometry(opening.Shape, opening.Index)
            {
                Model = opening
            };

            if (opening.OpeningType != EOpeningType.Virtual)
            {
                openingGeo.Opening = opening.Opening;
            }
            var shp = new Polygon();

            // dx is the diameter, and the contour is a 32-point circle of radius dx/2 around
            // Center.
            double r = opening.dx / 2;
            var rva = 32;
            var angle = 360.0 / rva;
            for (int i = 0; i < rva; i++)
            {
                var vech = new Vector2D(r, 0);
                vech.Rotate(i * angle);
                vech.Translate(opening.Center.X, opening.Center.Y);
                shp.Points.Add(vech);
            }
            openingGeo.Contour = shp;

            // The shadow joins two arcs of radius r, using sin for X and cos for Y so angles run
            // from the +Y axis. The first arc, around Center, runs from 225 to 405 degrees: 181
            // points from the (-,-) diagonal through the top point to the (+,+) diagonal. The
            // second runs back from 29 to -120 degrees (150 points) around Center shifted by
            // (+r/10, -r/10), so (5, -5) when r is 50.
            shp = new Polygon();
            var PointBig = new Vector2D(opening.Center.X, opening.Center.Y);
            var Point = new Vector2D(opening.Center.X + r / 10, opening.Center.Y - r / 10);

            for (double i = 225d; i <= 405d; i++)
            {
                shp.Points.Add(new Vector2D(Math.Sin(i * Math.PI / 180d) * r + PointBig.X, Math.Cos(i * Math.PI / 180d) * r + PointBig.Y));
            }

            for (double i = 29d; i >= -120d; i=i-1)
            {
                var num2 = r;
                shp.Points.Add(new Vector2D(Math.Sin(i * Math.PI / 180d) * num2 + Point.X, Math.Cos(i * Math.PI / 180d) * num2 + Point.Y));
            }
            openingGeo.InnerShadow = shp;
            slabGeo.Openings.Add(openingGeo);
        }


        private void CreateRectangularOpeningGeometry(SlabPlanGeometry slabGeo, IOpeningModel opening)
        {
            var openingGeo = new OpeningPlanGeometry(opening.Shape, opening.Index)
            {
                Model = opening
            };

            if (opening.OpeningType != EOpeningType.Virtual)
            {
                openingGeo.Opening = opening.Opening;
            }
            var shp = new Polygon();

            // dx and dy hold half sizes here. The corners are built around the origin and then
            // shifted to Center.
            double dx = opening.dx / 2;
            double dy = opening.dy / 2;

            shp.Points.Add(new Vector2D(-dx, -dy));
            shp.Points.Add(new Vector2D(dx, -dy));
            shp.Points.Add(new Vector2D(dx, dy));
            shp.Points.Add(new Vector2D(-dx, dy));
            foreach (var point in shp.Points)
            {
                point.Translate(opening.Center.X, opening.Center.Y);
            }
            openingGeo.Contour = shp;

            shp = new Polygon();

            // The shadow is a band along the -X and +Y sides that tapers to 1 unit at its two
            // ends. At the corner it is one fifth of the smaller half size wide. For a 200 by 100
            // opening the taper is 10, and the points are (-100,-50), (-99,-50), (-90,40),
            // (100,49), (100,50), (-100,50) before the shift.
            var small_dxdy = Math.Min(dx / 5,dy/5);
            shp.Points.Add(new Vector2D(-dx , -dy));
            shp.Points.Add(new Vector2D(-dx + 1, -dy));
            shp.Points.Add(new Vector2D(-dx + small_dxdy, dy - small_dxdy));
            shp.Points.Add(new Vector2D(dx, dy -1));
            shp.Points.Add(new Vector2D(dx, dy));
            shp.Points.Add(new Vector2D(-dx, dy));
            foreach (var point in shp.Points)
            {
                point.Translate(opening.Center.X, opening.Center.Y);
            }
            openingGeo.InnerShadow = shp;
            slabGeo.Openings.Add(openingGeo);
        }
    }
}
