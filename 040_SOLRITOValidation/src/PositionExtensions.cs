using SOLRITO.Contracts;
using SOLRITO.Project;
using SellaVia.Measurement;

namespace SOLRITO.Validation
{
    /// <summary>
    /// Values of a position as the kernels read them: the cover that matters is the upper one,
    /// except for ground slabs and single foundations (punched from below), where it is the lower one.
    /// </summary>
    internal static class PositionExtensions
    {
        public static T GetValueBySlabPosition<T>(this HDBPosition position, T top, T bottom)
        {
            return Default.ValidationKernel.IsTop(position.Geometry.Slab.SlabType) ? top : bottom;
        }

        public static IMeasurementProperty<Linear> GetStaticHeightX(this HDBPosition position) => position.Geometry.Slab.dm;

        public static IMeasurementProperty<Linear> GetHeight(this HDBPosition position) => position.Geometry.Slab.h;

        public static IMeasurementProperty<Linear> GetCo(this HDBPosition position) => position.Geometry.Slab.Co;

        public static IMeasurementProperty<Linear> GetCu(this HDBPosition position) => position.Geometry.Slab.Cu;
    }
}
