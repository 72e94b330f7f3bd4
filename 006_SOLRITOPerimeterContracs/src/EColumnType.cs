/*
 * Lists the column shapes a perimeter model reports through ColumnType.
 */
namespace SOLRITO.Perimeter.Contracs
{
    public enum EColumnType
    {
        Rectangle, 
        Circle, 
        Oval, 
        InternalCorner,
        Wallend
    }
}
