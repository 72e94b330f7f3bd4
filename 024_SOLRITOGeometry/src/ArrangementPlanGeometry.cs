/*
 * Plan-view container whose rail list starts empty and cannot be replaced, only filled by callers.
 */
using SOLRITO.Contracts;
using System.Collections.Generic;

namespace SOLRITO.Geometry
{
    internal class ArrangementPlanGeometry : IArrangementPlanGeometry
    {
        public List<IRailPlanGeometry> Rails { get; } = new List<IRailPlanGeometry>();

        public ArrangementPlanGeometry() {}
    }
}
