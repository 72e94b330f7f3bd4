/*
 * 3D arrangement of positions with one shared vertical offset; the element list starts empty and
 * can only be filled, not replaced.
 */
using System.Collections.Generic;
using SOLRITO.Contracts;
using SOLRITO.Contracts.Geometry;
using HdbZ.Contracts;

namespace SOLRITO.Geometry
{
    internal class HdbZArrangement3DGeometry : IHdbZArrangement3DGeometry
    {
        public List<IHDBZPosition> Elements { get; } = new List<IHDBZPosition>();
        public HdbZArrangement3DGeometry() { }

        public double OffsetZ { get; set; }
    }
}
