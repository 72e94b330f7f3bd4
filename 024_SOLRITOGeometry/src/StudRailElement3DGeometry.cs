/*
 * One stud rail element in 3D: a sheet outline with thickness and vertical offset, and anchors
 * with their positions, integer entries and own vertical offset. The anchor position list is null
 * until assigned, while the integer list starts empty.
 */
using SOLRITO.Contracts;
using SOLRITO.Contracts.Geometry;
using SellaVia.Math;
using System.Collections.Generic;

namespace SOLRITO.Geometry
{
    internal class StudRailElement3DGeometry : IStudRailElement3DGeometry
    {
        public IPolygon SheetContour { get; set; }

        public double SheetThickness { get; set; }

        public double SheetOffsetZ { get; set; }

        public List<Vector2D> AnchorPositions { get; set; }

        public List<int> AnchorGeometries { get; } = new List<int>();

        public double AnchorOffsetZ { get; set; }

        public StudRailElement3DGeometry() {}
    }
}
