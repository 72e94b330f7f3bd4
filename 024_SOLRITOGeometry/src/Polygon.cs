/*
 * Ordered point list forming a polygon outline; the list exists from construction and is never
 * null.
 */
using SOLRITO.Contracts.Geometry;
using SellaVia.Math;
using System.Collections.Generic;

namespace SOLRITO.Geometry
{
    internal class Polygon : IPolygon
    {
        public List<Vector2D> Points { get; } = new List<Vector2D>();

        public Polygon() { }
    }
}
