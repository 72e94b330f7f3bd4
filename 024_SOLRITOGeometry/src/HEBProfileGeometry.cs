/*
 * Two data holders for an HEB profile in 3D: HEBProfileGeometry places it with an insert point,
 * direction and length and starts with an empty polygon contour, while HEBProfileValues carries
 * its section dimensions as plain doubles.
 */
using SOLRITO.Contracts.Geometry;
using SellaVia.Math;

namespace SOLRITO.Geometry
{
    internal class HEBProfileGeometry : IHEBProfile3DGeometry
    {
        public IPolygon Contour { get; set; } = new Polygon();

        public HEBProfileGeometry() { }

        public Vector2D InsertPoint { get; set; }

        public UnitVector2D Direction { get; set; }

        public double Length { get; set; }

        public IHEBProfileValues ProfileValues { get; set; }
    }

    internal class HEBProfileValues : IHEBProfileValues
    {
        public HEBProfileValues() { }
        public double Height { get; set; }

        public double Width { get; set; }

        public double Tg { get; set; }

        public double Ts { get; set; }

        public double Radius { get; set; }
    }
}
