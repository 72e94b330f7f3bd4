/*
 * Adds nothing to PerimeterStrategy_Angular_RectangularCorner, so it builds perimeters exactly as
 * that class does.
 */
using SellaVia.Math;
using HdbZ.Contracts;

namespace SOLRITO.Perimeter.Calculation
{
    internal class PerimeterStrategy_Angular_CircularCorner : PerimeterStrategy_Angular_RectangularCorner
    {
        public PerimeterStrategy_Angular_CircularCorner()
        {
        }
    }
}
