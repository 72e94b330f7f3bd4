/*
 * Holds one polygon contour: empty by default, or a point-by-point copy of a given polygon;
 * subclasses assign their own through the protected setter.
 */
using SOLRITO.Contracts.Geometry;

namespace HdbZ.Geometry
{
    public class ContourGeometryModel : IContourGeometryModel
    {
        public ContourGeometryModel()
        {
            this.Contour = new Polygon();
        }

        public ContourGeometryModel(IPolygon polygon)
        {
            this.Contour = new Polygon(polygon);
        }

        public IPolygon Contour { get; protected set; }
    }
}
