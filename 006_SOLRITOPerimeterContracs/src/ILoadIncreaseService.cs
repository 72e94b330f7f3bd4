/*
 * Takes a computed perimeter and returns its plastic shear stress distribution values.
 */
namespace SOLRITO.Perimeter.Contracs
{
    public interface ILoadIncreaseService
    {
        IPlasticShearStessDistributionValues Calculation(IPerimeter perimeter);
    }
}
