/*
 * Adds influence length, wall thickness and reduced wall thickness to wall-end models.
 */
namespace SOLRITO.Perimeter.Contracs
{
    public interface IColumnWallendModel : IPerimeterModel
    {
        double LengthOfInfluence { get; set; }
        double Wallthickness { get; set; }

        double ReducedWallthickness { get; set; }
    }
}
