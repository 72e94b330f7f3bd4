/*
 * Contract for an edge's r, Angle and Direction, implemented by EdgeModel.
 */
using SellaVia.Math;

namespace SOLRITO.Perimeter.Contracs
{
    public interface IEdgeModel
    {
        double r { get; set; }

        double Angle { get; set; }

        EMathDirection Direction { get; set; }
    }
}
