/*
 * Coordinate contracts, where the 3D interface adds Z to the 2D X and Y.
 */
using System;

namespace SOLRITO.Graphic3D
{
    public interface IVirtualObject2D
    {
        Double X { get; }
        Double Y { get; }
    }

    public interface IVirtualObject3D : IVirtualObject2D
    {
        Double Z { get; }
    }
}
