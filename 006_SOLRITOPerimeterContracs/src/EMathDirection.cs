/*
 * Gives a positive or negative sense for edge direction and arc rotation.
 */
namespace SOLRITO.Perimeter.Contracs
{
    public enum EMathDirection
    {
        Positive, Negative
    }
}
