/*
 * Plan-view data for one stud rail: outline, anchor diameter, anchor positions and the rail
 * itself; the position list is null until assigned.
 */
using SOLRITO.Contracts;
using SOLRITO.Contracts.Geometry;
using SellaVia.Math;
using System.Collections.Generic;

namespace SOLRITO.Geometry
{
    internal class RailPlanGeometry : IRailPlanGeometry
    {
        public RailPlanGeometry() {}

        public IPolygon Contour { get; set; }

        public double AnchorDiameter { get; set; }
       
        public List<Vector2D> AnchorPositions { get; set; }

        public IStudRail Rail { get; set; }
    }
}
