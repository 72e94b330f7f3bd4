/*
 * A support in 3D coordinates with edge and top checks and a geometry type. It gives a translation
 * and a rotation for each axis and has write-only slab and position links.
 */
namespace SOLRITO.Graphic3D
{
    using SOLRITO.Project;

    public interface IVirtualSupport : IVirtualObject3D, IVirtualObject2D
    {
        bool isEdge();
        bool isTop();

        double TranslationX { get; }

        double TranslationY { get; }

        double TranslationZ { get; }

        GeoType GeoType { get; }

        double RotationX { get; }

        double RotationY { get; }

        double RotationZ { get; }

        IVirtualSlab Slab { set; }

        HDBPosition Position
        {
            set;
        }
    }
}
