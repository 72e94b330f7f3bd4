/*
 * Read-only view of a placed lattice girder: its dimensions, its position in plan by BasePoint and
 * Direction, and its flags, written as one XML element that the factory reads back.
 */
using SellaVia.Math;

namespace Pririra.Contracts
{
    public interface ILatticeGirder
    {
        string Name { get; }
        /// <summary>Lengths in mm.</summary>
        double Length { get; }
        double Height { get; }
        double UpperLoopOfDiagonals { get; }
        Vector2D BasePoint { get; }
        Vector2D Direction { get; }
        bool IsFrontOfColumn { get; }
        bool IsIncludingDiagonals { get; }

        /// <summary>One &lt;LatticeGirder&gt; element, read back by LatticeGirderFactory.CreateFromXML.</summary>
        string GetXMLValues();
    }
}
