/*
 * Turns a model with a single edge into a perimeter by choosing the pair of perimeter locations
 * that fits the edge that is set and the way it points; CreatePerimeterWithLocation in the base
 * class builds the geometry.
 */
using SOLRITO.Perimeter.Contracs;

namespace SOLRITO.Perimeter.Calculation
{
    internal class PerimeterStrategy_Angular_RectangularEdge : PerimeterStrategy_Angular_Base
    {
        public PerimeterStrategy_Angular_RectangularEdge()
        {
        }

        /// <summary>
        /// Returns null for a null model, for any edge type other than Edge, and when both or
        /// neither of EdgeX and EdgeY are set. Example: only EdgeY set with direction Negative
        /// gives BottomLeft, then TopLeft.
        /// </summary>
        public override IPerimeter CreatePerimeter(IPerimeterModel model)
        {
            if (model == null || model.EdgeType != EEdgeType.Edge)
            {
                return null;
            }

            if (model.EdgeX != null && model.EdgeY == null && model.EdgeX.Direction == EMathDirection.Positive)
            {
                return CreatePerimeterWithLocation(model, EPerimeterLocation.LeftTop, EPerimeterLocation.RightTop);
            }
            else if (model.EdgeX != null && model.EdgeY == null && model.EdgeX.Direction == EMathDirection.Negative)
            {
                return CreatePerimeterWithLocation(model, EPerimeterLocation.RightBottom, EPerimeterLocation.LeftBottom);
            }
            if (model.EdgeY != null && model.EdgeX == null && model.EdgeY.Direction == EMathDirection.Negative)
            {
                return CreatePerimeterWithLocation(model, EPerimeterLocation.BottomLeft, EPerimeterLocation.TopLeft);
            }
            else if (model.EdgeY != null && model.EdgeX == null && model.EdgeY.Direction == EMathDirection.Positive)
            {
                return CreatePerimeterWithLocation(model, EPerimeterLocation.TopRight, EPerimeterLocation.BottomRight);
            }
            return null;
        }
    }
}
