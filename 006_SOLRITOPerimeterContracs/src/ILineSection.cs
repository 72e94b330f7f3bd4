/*
 * Contract for a straight section given by start and end vectors, with a read-only unit direction
 * vector. The vectors expand in property grids.
 */
using SellaVia.Math;
using System.ComponentModel;

namespace SOLRITO.Perimeter.Contracs
{
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public interface ILineSection : ISection
    {
        [TypeConverter(typeof(ExpandableObjectConverter))]
        Vector2D StartVector { get; set; }

        [TypeConverter(typeof(ExpandableObjectConverter))]
        Vector2D EndVector { get; set; }

        UnitVector2D DirectionVector { get; }
    }
}
