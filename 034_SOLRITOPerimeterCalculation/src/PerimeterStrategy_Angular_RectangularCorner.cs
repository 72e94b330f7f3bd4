/*
 * Chooses the start and end locations for a corner edge from the signs of the EdgeX and EdgeY
 * directions and passes them to CreatePerimeterWithLocation. The base class then merges collinear
 * sections and removes spikes from the result.
 */
using SOLRITO.Perimeter.Contracs;

namespace SOLRITO.Perimeter.Calculation
{
    internal class PerimeterStrategy_Angular_RectangularCorner : PerimeterStrategy_Angular_Base
    {
        public PerimeterStrategy_Angular_RectangularCorner()
        {
        }

        /// <summary>
        /// Returns null for a null model, a non-Corner edge, a missing edge, or a direction
        /// combination not listed below.
        /// </summary>
        public override IPerimeter CreatePerimeter(IPerimeterModel model)
        {
            if (model == null || model.EdgeType != EEdgeType.Corner)
            {
                return null;
            }
            else if (model.EdgeX != null && model.EdgeY != null && model.EdgeX.Direction == EMathDirection.Positive && model.EdgeY.Direction == EMathDirection.Negative)
            {
                // Positive X, negative Y: the walk starts at the leftmost position below the
                // x-axis, with a lead-in from the left line, and ends at the top line.
                return CreatePerimeterWithLocation(model, EPerimeterLocation.BottomLeft, EPerimeterLocation.RightTop);
            }
            else if (model.EdgeX != null && model.EdgeY != null && model.EdgeX.Direction == EMathDirection.Positive && model.EdgeY.Direction == EMathDirection.Positive)
            {
                // Both positive: it starts at the highest position left of the y-axis, coming from
                // the top line, and ends at the right line.
                return CreatePerimeterWithLocation(model, EPerimeterLocation.LeftTop, EPerimeterLocation.BottomRight);
            }
            else if (model.EdgeY != null && model.EdgeX != null && model.EdgeX.Direction == EMathDirection.Negative && model.EdgeY.Direction == EMathDirection.Negative)
            {
                // Both negative: it starts at the lowest position right of the y-axis, coming from
                // the bottom line, and ends at the left line.
                return CreatePerimeterWithLocation(model, EPerimeterLocation.RightBottom, EPerimeterLocation.TopLeft);
            }
            else if (model.EdgeY != null && model.EdgeX != null && model.EdgeX.Direction == EMathDirection.Negative && model.EdgeY.Direction == EMathDirection.Positive)
            {
                // Negative X, positive Y: it starts at the rightmost position above the x-axis,
                // coming from the right line, and ends at the bottom line.
                return CreatePerimeterWithLocation(model, EPerimeterLocation.TopRight, EPerimeterLocation.LeftBottom);
            }
            return null;
        }
    }
}
