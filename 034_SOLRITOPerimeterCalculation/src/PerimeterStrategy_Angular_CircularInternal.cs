/*
 * Inherits all behaviour of PerimeterStrategy_Angular_RectangularInternal without any change.
 */
namespace SOLRITO.Perimeter.Calculation
{
    internal class PerimeterStrategy_Angular_CircularInternal : PerimeterStrategy_Angular_RectangularInternal
    {
        public PerimeterStrategy_Angular_CircularInternal()
        {
        }
    }
}
