/*
 * Builds the slab outline with the same steps as the rectangular strategy it extends: it sets the
 * edge reaches from the free edges, then joins the bottom, right, top and left point lists into
 * one polygon.
 */
using SellaVia.Math;
using SOLRITO.Contracts;
using SOLRITO.Contracts.Geometry;
using System.Linq;
using System.Collections.Generic;

namespace SOLRITO.Geometry
{
    internal class SlabWallendStrategy : SlabRectangleStrategy
    {
        public SlabWallendStrategy(IColumnGeometryModel geometryModel)
                : base(geometryModel) { }

        /// <summary>
        /// Sets the four edge reaches before calling the inherited getEdgePoints methods, which
        /// read them. The body matches the base CreateGeometry, so the same model gives the same
        /// kind of outline.
        /// </summary>
        protected override ISlabPlanGeometry CreateGeometry()
        {
            var geometry = new SlabPlanGeometry();

            this.edgeDistanceLeft = m_GeometryModel.EdgeY != null && m_GeometryModel.EdgeY.Direction == EMathDirection.Negative ? m_GeometryModel.EdgeY.r : m_dm_x_6;
            this.edgeDistanceRight = m_GeometryModel.EdgeY != null && m_GeometryModel.EdgeY.Direction == EMathDirection.Positive ? m_GeometryModel.EdgeY.r : m_dm_x_6;
            this.edgeDistanceTop = m_GeometryModel.EdgeX != null && m_GeometryModel.EdgeX.Direction == EMathDirection.Positive ? m_GeometryModel.EdgeX.r : m_dm_x_6;
            this.edgeDistanceBottom = m_GeometryModel.EdgeX != null && m_GeometryModel.EdgeX.Direction == EMathDirection.Negative ? m_GeometryModel.EdgeX.r : m_dm_x_6;

            var contour = new Polygon();
            var points = getEdgePointsBottom()
                .Concat(getEdgePointsRight())
                .Concat(getEdgePointsTop())
                .Concat(getEdgePointsLeft());
            contour.Points.AddRange(points.ToList());

            geometry.Contour = contour;
            return geometry;
        }
    }
}
