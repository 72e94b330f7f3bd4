/*
 * Abstract base for strategies that turn a project position into an IGeometryModel, carrying a
 * settable application service reference.
 */
using SOLRITO.Contracts;
using SOLRITO.Contracts.Geometry;

namespace SOLRITO.Geometry
{
    internal abstract class GeometryModelBaseStrategy
    {
        public GeometryModelBaseStrategy()
        {

        }
        public IApplicationService ServiceProvider { get; set; }
        public abstract IGeometryModel CreateGeometryModel(IPosition position);
    }
}
