/*
 * Builds a plan outline for every rail in an arrangement. Each rail becomes a four-point rectangle
 * drawn along the rail's direction from its insert point. The rectangles are collected as
 * RailPlanGeometry items in one ArrangementPlanGeometry.
 */
using SOLRITO.Contracts;
using SellaVia.Math;
using System;

namespace SOLRITO.Geometry
{
    internal class ArrangementPlanStrategy
    {
        public ArrangementPlanStrategy()
        {

        }

        public IArrangementPlanGeometry Create(IRailList arrangement)
        {
            double draw_dxdy = 20;
            var arrPlanGeo = new ArrangementPlanGeometry();
            foreach (var rl in arrangement)
            {
                var railPlanGeo = new RailPlanGeometry();
                railPlanGeo.Rail = rl;
                var railShp = new Polygon();
                // Half of the fixed drawing width of 20 is offset sideways and turned with the
                // rail. Scaling that offset by -2 later reaches the opposite side. For angle 0,
                // insert point (0,0) and length 100, the corners are (0,10), (100,10), (100,-10),
                // (0,-10).
                var railStartVech = new SellaVia.Math.Vector2D(0, draw_dxdy / 2);
                railStartVech.Rotate(rl.Direction.Angle);
                railShp.Points.Add(rl.InsertPoint + railStartVech);
                var railIncVech = new SellaVia.Math.Vector2D(rl.Length, 0);
                railIncVech.Rotate(rl.Direction.Angle);
                railShp.Points.Add(railShp.Points[0] + railIncVech);
                railStartVech = railStartVech * -2;
                railShp.Points.Add(railShp.Points[1] + railStartVech);
                railIncVech.Negate();
                railShp.Points.Add(railShp.Points[2] + railIncVech);
                railPlanGeo.Contour = railShp;
                arrPlanGeo.Rails.Add(railPlanGeo);
            }
            return arrPlanGeo;
        }
    }
}
