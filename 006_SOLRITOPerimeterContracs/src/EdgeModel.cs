/*
 * Plain serializable holder for an edge's r, Angle and Direction values, implementing IEdgeModel
 * with no logic of its own.
 */
using SellaVia.Math;
using System;

namespace SOLRITO.Perimeter.Contracs
{
    [Serializable]
    public class EdgeModel : IEdgeModel
    {
        public EdgeModel()
        {
        }

        public double r { get; set; }

        public double Angle { get; set; }

        public EMathDirection Direction { get; set; }
    }
}
