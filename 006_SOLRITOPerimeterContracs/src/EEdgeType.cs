/*
 * Names the edge treatment options held in a model's EdgeType.
 */
namespace SOLRITO.Perimeter.Contracs
{
    public enum EEdgeType
    {
        None, Edge, Corner
    }
}
