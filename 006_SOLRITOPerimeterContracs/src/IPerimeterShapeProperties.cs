/*
 * Groups an edge type with the x and y edge models.
 */
namespace SOLRITO.Perimeter.Contracs
{
    public interface IPerimeterShapeProperties
    {
        EEdgeType EdgeType { get; set; }
        IEdgeModel EdgeX { get; set; }
        IEdgeModel EdgeY { get; set; }
    }
}
