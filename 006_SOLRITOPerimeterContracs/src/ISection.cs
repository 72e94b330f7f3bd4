/*
 * Base contract for any perimeter section, exposing only its length.
 */
namespace SOLRITO.Perimeter.Contracs
{
    public interface ISection
    {
        double length { get; }
    }
}
