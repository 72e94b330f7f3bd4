/*
 * Describes a perimeter as a list of sections, with its total length and a collision flag.
 */
using System.Collections.Generic;

namespace SOLRITO.Perimeter.Contracs
{
    public interface IPerimeter
    {
        List<ISection> Sections { get; }
        double length { get; }
        bool HasCollisions { get; }
    }
}
