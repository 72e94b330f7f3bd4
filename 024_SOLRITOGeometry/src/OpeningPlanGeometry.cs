/*
 * Plan-view drawing data for one opening: shape and index fixed at construction, contour and inner
 * shadow polygons, dimension lines in a list that starts empty, and links back to the perimeter
 * opening and its model.
 */
using SOLRITO.Contracts;
using SOLRITO.Contracts.Geometry;
using IOpening = SOLRITO.Perimeter.Contracs.IOpening;
using System.Collections.Generic;

namespace SOLRITO.Geometry
{
    internal class OpeningPlanGeometry : IOpeningPlanGeometry
    {
        public OpeningPlanGeometry(EOpeningShape shape, int index)
        {
            Shape = shape;
            Index = index;
        }

        public EOpeningShape Shape { get; private set; }

        public int Index { get; private set; }

        public List<IDimensionLineGeometry> DimensionLines { get; } = new List<IDimensionLineGeometry>();

        public IPolygon Contour { get; set; }

        public IPolygon InnerShadow { get; set; }

        public IOpening Opening { get; set; }

        public IOpeningModel Model { get; set; }
    }
}
