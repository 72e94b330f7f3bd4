/*
 * Exposes the column perimeter model used for perimeter calculation.
 */
namespace SOLRITO.Perimeter.Contracs
{
    public interface IModelForCalculationOfPerimeter
    {
        IPerimeterModel PerimeterModel { get; }
    }
}
