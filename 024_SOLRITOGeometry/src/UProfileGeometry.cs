/*
 * Places a U profile in 3D by insert point, direction and length; its contour starts as an empty
 * polygon.
 */
using SOLRITO.Contracts.Geometry;
using SellaVia.Math;

namespace SOLRITO.Geometry
{
    internal class UProfileGeometry : IUProfile3DGeometry
    {
        public IPolygon Contour { get; set; } = new Polygon();

        public UProfileGeometry() { }

        public Vector2D InsertPoint { get; set; }

        public UnitVector2D Direction { get; set; }

        public double Length { get; set; }
    }
}
