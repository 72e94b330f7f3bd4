/*
 * Plan-view slab: a settable outline polygon and an opening list that starts empty and is filled
 * by callers.
 */
using SOLRITO.Contracts.Geometry;
using System.Collections.Generic;

namespace SOLRITO.Geometry
{
    internal class SlabPlanGeometry : ISlabPlanGeometry
    {
        public List<IOpeningPlanGeometry> Openings { get; } = new List<IOpeningPlanGeometry>();

        public SlabPlanGeometry() {}

        public IPolygon Contour { get; set; }
    }
}
