/*
 * Draws a rectangular column as a four-point outline centred on the origin, with the model's x and
 * y as full side lengths. A model of any other kind yields null.
 */
using SOLRITO.Contracts.Geometry;
using SellaVia.Math;

namespace SOLRITO.Geometry
{
    internal class ColumnRectangleStrategy : ColumnBaseStrategy
    {
        public ColumnRectangleStrategy(IGeometryModel geometryModel) : base(geometryModel)
        {

        }
        protected override IColumnPlanGeometry CreateGeometry()
        {
            var columnRectangle = m_GeometryModel as IColumnRectangleModel;
            var columnGeo = new ColumnPlanGeometry();
            if (columnRectangle == null) { return null; }
            var shp = new Polygon();
            // The sizes are halved so the corners sit at ±x/2 and ±y/2. For x=400 and y=300 the
            // corners are (±200, ±150).
            var x = columnRectangle.x / 2;
            var y = columnRectangle.y / 2;
            shp.Points.Add(new Vector2D(0 - x, 0 - y));
            shp.Points.Add(new Vector2D(x, 0 - y));
            shp.Points.Add(new Vector2D(x, y));
            shp.Points.Add(new Vector2D(0 - x, y));
            columnGeo.Contour = shp;
            return columnGeo;
        }
    }
}
