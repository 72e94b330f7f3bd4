/*
 * Inherits all behaviour of PerimeterStrategy_Angular_RectangularEdge without any change.
 */
namespace SOLRITO.Perimeter.Calculation
{
    internal class PerimeterStrategy_Angular_CircularEdge : PerimeterStrategy_Angular_RectangularEdge
    {
        public PerimeterStrategy_Angular_CircularEdge()
        {
        }
    }
}
