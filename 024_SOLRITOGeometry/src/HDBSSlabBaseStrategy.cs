/*
 * Abstract base for HDBS slab plan strategies. It holds the support model and leaves the geometry
 * and the slab length to subclasses. Create casts the geometry to SlabPlanGeometry, so any other
 * implementation type comes back as null. The numeric fields are defaults that subclasses can read
 * or change.
 */
using SOLRITO.Contracts.Geometry;

namespace SOLRITO.Geometry
{
    internal abstract class HDBSSlabBaseStrategy
    {
        protected ISlabSupportGeometryModel m_GeometryModel;

        protected abstract ISlabPlanGeometry CreateGeometry();
        protected abstract double GetSlabLength(ISlabSupportGeometryModel geometryModel);
        protected int _minHeight = -25;
        protected int _maxHeight = 25;
        protected int _slicesLength = 100;
        protected double m_dm_x_4 = 4;
        public HDBSSlabBaseStrategy(ISlabSupportGeometryModel geometryModel)
        {
            m_GeometryModel = geometryModel;
        }

        public ISlabPlanGeometry Create()
        {
            return CreateGeometry() as SlabPlanGeometry;
        }
    }
}
