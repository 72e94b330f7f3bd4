/*
 * Holds three plain settable anchor measurements, each zero until assigned, behind the
 * IAnchorGeometry contract.
 */
using SOLRITO.Contracts;

namespace SOLRITO.Geometry
{
    internal class AnchorGeometry : IAnchorGeometry
    {
        public AnchorGeometry() {}

        public double AnchorDiameter { get; set; }

        public double AnchorHeaderDiameter { get; set; }

        public double AnchorHeight { get; set; }
    }
}
