/*
 * Draws a round column as a 32-sided polygon centred on the origin, with the model's Radius used
 * directly as each vertex's distance from the centre.
 */
using SOLRITO.Contracts.Geometry;
using SellaVia.Math;

namespace SOLRITO.Geometry
{
    internal class ColumnCircleStrategy : ColumnBaseStrategy
    {
        public ColumnCircleStrategy(IGeometryModel geometryModel) : base(geometryModel)
        {

        }
        protected override IColumnPlanGeometry CreateGeometry()
        {
            var columnCircle = m_GeometryModel as IColumnCircleModel;
            var columnGeo = new ColumnPlanGeometry();
            // A model that is not a circle column yields null rather than an empty contour.
            if (columnCircle == null) { return null; }

            var shp = new Polygon();
            var R = columnCircle.Radius;
            var rva = 32;
            // 360 / 32 gives 11.25 degrees between vertices. The loop stops before 360 degrees, so
            // the first vertex is not repeated.
            var angle = 360.0 / rva;
            for (int i = 0; i < rva; i++)
            {
                var vech = new Vector2D(R, 0);
                vech.Rotate(i * angle);
                shp.Points.Add(vech);
            }
            columnGeo.Contour = shp;
            return columnGeo;
        }
    }
}
