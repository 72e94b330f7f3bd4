/*
 * A mutable polygon stored as an ordered list of Vector2D points. The copy constructor builds new
 * Vector2D instances from the source coordinates, and a null source throws NullReferenceException.
 */
using System.Collections.Generic;
using SOLRITO.Contracts.Geometry;
using SellaVia.Math;

namespace HdbZ.Geometry
{
    public class Polygon : IPolygon
    {
        public Polygon()
        {
            this.Points = new List<Vector2D>();
        }

        public Polygon(IPolygon polygon)
            : this()
        {
            foreach (var p in polygon.Points)
            {
                this.Points.Add(new Vector2D(p.X, p.Y));
            }
        }
        
        public List<Vector2D> Points { get; private set; }
    }
}
