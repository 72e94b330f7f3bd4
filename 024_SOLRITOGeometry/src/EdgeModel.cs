/*
 * Plain settable description of a slab edge: a value r, a direction and an angle.
 */
using SOLRITO.Contracts.Geometry;

namespace SOLRITO.Geometry
{
    public class EdgeModel : IEdgeModel
    {
        public EdgeModel() {}

        public double r { get; set; }

        public EMathDirection Direction { get; set; }

        public double Angle { get; set; }
    }
}
