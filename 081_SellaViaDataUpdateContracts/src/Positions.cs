using System.Collections.Generic;

namespace SellaVia.Data.Update
{
    /// <summary>
    /// A position that has to be calculated again, in its component.
    /// </summary>
    public interface IOutdatedPosition
    {
        StructureComponent Parent { get; }

        StructurePosition Original { get; }
    }

    /// <summary>
    /// A position calculated again, beside the original it replaces.
    /// </summary>
    public interface IUpdatedPosition
    {
        StructureComponent Parent { get; }

        StructurePosition Original { get; }

        StructurePosition Updated { get; }
    }

    /// <summary>
    /// Tells whether a position has to be calculated again.
    /// </summary>
    public interface IOutdatedPositionSurvey
    {
        bool UpdateNecessary(StructurePosition position);
    }

    /// <summary>
    /// Finds the outdated positions under an element.
    /// </summary>
    public interface IOutdatedPositionProvider
    {
        IEnumerable<IOutdatedPosition> ProvideFrom(StructureElement element);
    }
}
