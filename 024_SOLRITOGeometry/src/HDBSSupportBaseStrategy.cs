/*
 * Base for support outline strategies over an ISlabSupportGeometryModel. Create returns the
 * subclass geometry cast to ColumnPlanGeometry, and null for any other type.
 */
using SOLRITO.Contracts.Geometry;

namespace SOLRITO.Geometry
{
    /// <summary>
    /// 支撑几何策略基类
    /// </summary>
    internal abstract class HDBSSupportBaseStrategy
    {
        protected ISlabSupportGeometryModel m_GeometryModel;
        protected abstract IColumnPlanGeometry CreateGeometry();
        protected double dimLineHeight = 213.75;


        public HDBSSupportBaseStrategy(ISlabSupportGeometryModel geometryModel)
        {
            m_GeometryModel = geometryModel;
        }

        public IColumnPlanGeometry Create()
        {
            return CreateGeometry() as ColumnPlanGeometry;
        }
    }
}
