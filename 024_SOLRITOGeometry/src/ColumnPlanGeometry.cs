/*
 * Plan-view column outline held as a single settable polygon, null until assigned.
 */
using SOLRITO.Contracts.Geometry;

namespace SOLRITO.Geometry
{
    internal class ColumnPlanGeometry : IColumnPlanGeometry
    {
        public ColumnPlanGeometry() {}

        public IPolygon Contour { get; set; }
    }
}
