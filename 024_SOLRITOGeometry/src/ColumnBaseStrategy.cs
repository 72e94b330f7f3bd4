/*
 * Abstract base for column plan strategies. It keeps the geometry model given at construction, and
 * Create returns the subclass's CreateGeometry result cast to ColumnPlanGeometry, so any other
 * implementation type comes back as null.
 */
using SOLRITO.Contracts.Geometry;
using SellaVia.Math;

namespace SOLRITO.Geometry
{
    internal abstract class ColumnBaseStrategy
    {
        protected IGeometryModel m_GeometryModel;
        protected abstract IColumnPlanGeometry CreateGeometry();
        protected double dimLineHeight = 213.75;
        public ColumnBaseStrategy(IGeometryModel geometryModel)
        {
            m_GeometryModel = geometryModel;
        }

        public IColumnPlanGeometry Create()
        {
            return CreateGeometry() as ColumnPlanGeometry;
        }
    }
}
