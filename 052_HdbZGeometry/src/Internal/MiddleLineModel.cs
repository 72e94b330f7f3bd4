/*
 * Holds an ordered list of 2D points together with three separately stored points: two bending
 * middle points and a rotation point.
 */
using SOLRITO.Contracts.Geometry;
using SellaVia.Math;
using System.Collections.Generic;

namespace HdbZ.Geometry.Internal
{
    // Biegelinien an Mittellinie
    internal class MiddleLineModel : List<Vector2D>
    {
        public MiddleLineModel()
        {
            
        }
        public Vector2D MiddlepointBending1 { get; set; }
        public Vector2D MiddlepointBending2 { get; set; }
        public Vector2D RotationPoint { get; set; }
    }
}
