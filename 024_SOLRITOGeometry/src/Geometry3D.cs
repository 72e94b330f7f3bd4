/*
 * Collects what a 3D view needs: slab and column contours with their heights, opening contours,
 * the arrangement and reinforcement grid results. Every member is a settable reference that stays
 * null until assigned.
 */
using SOLRITO.Contracts;
using SOLRITO.Contracts.Geometry;
using System.Collections.Generic;

namespace SOLRITO.Geometry
{
    internal class Geometry3D : IGeometry3D
    {
        public Geometry3D() { }

        public IPolygon SlabContour { get; set; }

        public double SlabHeight { get; set; }

        public IPolygon ColumnContour { get; set; }

        public List<IPolygon> OpeningContours { get; set; }

        public double ColumnHeight { get; set; }

        public IArrangement3DGeometry Arrangement { get; set; }

        public IReinforcementGridResults ReinforcementGrid { get; set; }
    }
}
