/*
 * Adds the x, x1, y and y1 dimensions to rectangular column models.
 */
namespace SOLRITO.Perimeter.Contracs
{
    public interface IColumnRectangleModel: IPerimeterModel
    {
        double x { get; set; }
        double x1 { get; set; }
        double y { get; set; }
        double y1 { get; set; }
    }
}
