/*
 * Draws the plan outline of an intermediate support: the same centred rectangle, SupportDepth by
 * SlabWidth, that the end support strategy builds.
 */
using SOLRITO.Contracts.Geometry;
using SellaVia.Math;

namespace SOLRITO.Geometry
{
    /// <summary>
    /// 中间支撑策略
    /// </summary>
    internal class IntermediateSupportHDBSStrategy : HDBSSupportBaseStrategy
    {
        public IntermediateSupportHDBSStrategy(ISlabSupportGeometryModel geometryModel) : base(geometryModel)
        { }
        protected override IColumnPlanGeometry CreateGeometry()
        {
            var supportGeo = new ColumnPlanGeometry();
            // A null model yields null. Otherwise a depth of 400 and a width of 1200 give corners
            // at (±200, ±600).
            if (m_GeometryModel == null) { return null; }
            double x = m_GeometryModel.SupportDepth / 2;
            double y = m_GeometryModel.SlabWidth / 2;
            var shp = new Polygon();
            shp.Points.Add(new Vector2D(0 - x, 0 - y));
            shp.Points.Add(new Vector2D(x, 0 - y));
            shp.Points.Add(new Vector2D(x, y));
            shp.Points.Add(new Vector2D(0 - x, y));
            supportGeo.Contour = shp;
            return supportGeo;
        }
    }
}
