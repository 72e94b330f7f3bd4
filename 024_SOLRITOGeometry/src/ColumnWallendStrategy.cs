/*
 * Draws a wall-end column as a rectangle centred on the origin, Wallthickness by
 * LengthOfInfluence. A model of any other kind yields null.
 */
using SOLRITO.Contracts.Geometry;
using SellaVia.Math;

namespace SOLRITO.Geometry
{
    internal class ColumnWallendStrategy : ColumnBaseStrategy
    {
        public ColumnWallendStrategy(IGeometryModel geometryModel) : base(geometryModel)
        {

        }
        protected override IColumnPlanGeometry CreateGeometry()
        {
            var columnWallend = m_GeometryModel as IColumnWallendModel;
            var columnGeo = new ColumnPlanGeometry();
            if (columnWallend == null) { return null; }
            var x = columnWallend.Wallthickness / 2;
            var y = columnWallend.LengthOfInfluence / 2;
            var shp = new Polygon();
            // When EdgeY is set the two sides swap, so the long side runs along X instead of Y.
            // For thickness 200 and length 1000, the rectangle is ±100 by ±500 normally and ±500
            // by ±100 with EdgeY.
            if (columnWallend.EdgeY != null)
            {
                x = columnWallend.LengthOfInfluence / 2;
                y = columnWallend.Wallthickness / 2;
            }
            shp.Points.Add(new Vector2D(0 - x, 0 - y));
            shp.Points.Add(new Vector2D(x, 0 - y));
            shp.Points.Add(new Vector2D(x, y));
            shp.Points.Add(new Vector2D(0 - x, y));
            columnGeo.Contour = shp;
            return columnGeo;
        }
    }
}
