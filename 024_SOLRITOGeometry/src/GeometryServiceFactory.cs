/*
 * Hands out a new, not yet loaded GeometryService on each request.
 */
using SellaVia.Common;

namespace SOLRITO.Geometry
{
    public class GeometryServiceFactory : IServiceFactory
    {
        public IService CreateService() => new GeometryService();
    }
}
