/*
 * Read-only result values xs, ys, W1x and W1y, as returned by ILoadIncreaseService.
 */
namespace SOLRITO.Perimeter.Contracs
{
    public interface IPlasticShearStessDistributionValues
    {
        double xs { get; }
        double ys { get; }
        double W1x { get; }
        double W1y { get; }
    }
}
