/*
 * Draws an inner-corner column as an L-shaped six-point outline, then mirrors it according to the
 * edges the model carries. CreateGeometry builds the L in one fixed orientation. TransformContour
 * then reads EdgeX and EdgeY, which GeometryModelStrategy_HDB sets for UnitCase 8, and flips the
 * outline.
 */
using SOLRITO.Contracts.Geometry;
using SellaVia.Math;
using System.Windows.Media;

namespace SOLRITO.Geometry
{
    internal class ColumnInternalCornerStrategy : ColumnBaseStrategy
    {
        public ColumnInternalCornerStrategy(IGeometryModel geometryModel) : base(geometryModel)
        {

        }
        protected override IColumnPlanGeometry CreateGeometry()
        {
            var columnRectangle = m_GeometryModel as IColumnInternalCornerModel;
            var columnGeo = new ColumnPlanGeometry();
            if (columnRectangle == null) { return null; }
            var shp = new Polygon();
            // The L fills a square of side LengthOfInfluence, with legs Wallthickness wide along
            // the -Y and +X sides. For length 100 and thickness 20: (-50,-50), (50,-50), (50,50),
            // (30,50), (30,-30), (-50,-30).
            var x = columnRectangle.LengthOfInfluence / 2;
            var y = x;
            shp.Points.Add(new Vector2D(0 - x, 0 - y));
            shp.Points.Add(new Vector2D(x, 0 - y));
            shp.Points.Add(new Vector2D(x, y));
            shp.Points.Add(new Vector2D(x - columnRectangle.Wallthickness, y));
            shp.Points.Add(new Vector2D(x - columnRectangle.Wallthickness, 0 - y + columnRectangle.Wallthickness));
            shp.Points.Add(new Vector2D(0 - x, 0 - y + columnRectangle.Wallthickness));
            columnGeo.Contour = shp;
            
            TransformContour(columnGeo);
            return columnGeo;
        }

        protected void TransformContour(ColumnPlanGeometry geo)
        {
            var columnRectangle = m_GeometryModel as IColumnGeometryModel;
            if (columnRectangle.EdgeX == null && columnRectangle.EdgeY == null) { return; }
            // The matrix only scales by ±1, so it mirrors and does not rotate. A Positive EdgeY
            // flips X, and an EdgeX that is present but not Positive flips Y. With both edges null
            // the outline stays as built.
            var x = (columnRectangle.EdgeY == null || columnRectangle.EdgeY.Direction == EMathDirection.Negative) ? 1 : -1;
            var y = (columnRectangle.EdgeX == null || columnRectangle.EdgeX.Direction == EMathDirection.Positive) ? 1 : -1;
            var rotateMatrix = new Matrix(x, 0, 0, y, 0, 0);
            foreach (var point in geo.Contour.Points)
            {
                rotateMatrix.TransformVector2D(point);
            }
        }
    }
}
