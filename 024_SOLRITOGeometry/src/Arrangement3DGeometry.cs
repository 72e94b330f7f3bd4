/*
 * Groups the 3D parts of an arrangement: rails and anchor geometries in get-only lists created
 * empty, so callers fill them but never replace them, plus a settable shear head that is null
 * until assigned.
 */
using System.Collections.Generic;
using SOLRITO.Contracts;
using SOLRITO.Contracts.Geometry;

namespace SOLRITO.Geometry
{
    internal class Arrangement3DGeometry : IHdbArrangement3DGeometry
    {
        public List<IRail3DGeometry> Rails { get; } = new List<IRail3DGeometry>();
        public List<IAnchorGeometry> AnchorGeometries { get; } = new List<IAnchorGeometry>();

        public Arrangement3DGeometry() { }

        public ISteelShearhead3DGeometry SteelShearhead { get; set; }
    }
}
