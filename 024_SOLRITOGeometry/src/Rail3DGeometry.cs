/*
 * 3D rail holding its stud rail elements in a list that starts empty and cannot be replaced.
 */
using SOLRITO.Contracts;
using System.Collections.Generic;

namespace SOLRITO.Geometry
{
    internal class Rail3DGeometry : IRail3DGeometry
    {
        public List<IStudRailElement3DGeometry> StudRailElements { get; } = new List<IStudRailElement3DGeometry>();

        public Rail3DGeometry() {}
    }
}
