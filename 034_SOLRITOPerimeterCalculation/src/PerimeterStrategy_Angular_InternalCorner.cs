/*
 * Overrides the corner strategy's CreatePerimeter with the same four sign checks and the same
 * location pairs, so it builds the same perimeters as its parent. Each pair names where the walk
 * starts and which edge reference line the lead-out reaches; the base class then merges and
 * removes spikes.
 */
using SOLRITO.Perimeter.Contracs;

namespace SOLRITO.Perimeter.Calculation
{
    internal class PerimeterStrategy_Angular_InternalCorner : PerimeterStrategy_Angular_RectangularCorner
    {
        public PerimeterStrategy_Angular_InternalCorner()
        {
        }

        /// <summary>
        /// Accepts only Corner edges that have both EdgeX and EdgeY. Each direction combination
        /// picks a start and end location; any other combination returns null.
        /// </summary>
        public override IPerimeter CreatePerimeter(IPerimeterModel model)
        {
            if (model == null || model.EdgeType != EEdgeType.Corner)
            {
                return null;
            }
            else if (model.EdgeX != null && model.EdgeY != null && model.EdgeX.Direction == EMathDirection.Positive && model.EdgeY.Direction == EMathDirection.Negative)
            {
                // Starts at the leftmost position below the x-axis, with a lead-in from the left
                // reference line, and ends at the top reference line.
                return CreatePerimeterWithLocation(model, EPerimeterLocation.BottomLeft, EPerimeterLocation.RightTop);
            }
            else if (model.EdgeX != null && model.EdgeY != null && model.EdgeX.Direction == EMathDirection.Positive && model.EdgeY.Direction == EMathDirection.Positive)
            {
                // Starts at the highest position left of the y-axis, coming from the top reference
                // line, and ends at the right reference line.
                return CreatePerimeterWithLocation(model, EPerimeterLocation.LeftTop, EPerimeterLocation.BottomRight);
            }
            else if (model.EdgeY != null && model.EdgeX != null && model.EdgeX.Direction == EMathDirection.Negative && model.EdgeY.Direction == EMathDirection.Negative)
            {
                // Starts at the lowest position right of the y-axis, coming from the bottom
                // reference line, and ends at the left reference line.
                return CreatePerimeterWithLocation(model, EPerimeterLocation.RightBottom, EPerimeterLocation.TopLeft);
            }
            else if (model.EdgeY != null && model.EdgeX != null && model.EdgeX.Direction == EMathDirection.Negative && model.EdgeY.Direction == EMathDirection.Positive)
            {
                // Starts at the rightmost position above the x-axis, coming from the right
                // reference line, and ends at the bottom reference line.
                return CreatePerimeterWithLocation(model, EPerimeterLocation.TopRight, EPerimeterLocation.LeftBottom);
            }
            return null;
        }

    }
}
