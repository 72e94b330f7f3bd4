using SellaVia.Math;

namespace SOLRITO.Perimeter.Contracs
{
    public interface IOpening
    {
        // center relativ to the column
        Vector2D Center { get; }
        /// <summary>
        /// Opening extents in the x and y directions.
        /// </summary>
        double dx { get; }
        double dy { get; }
    }
}
