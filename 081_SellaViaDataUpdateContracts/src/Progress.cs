using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace SellaVia.Data.Update
{
    /// <summary>
    /// One step of an update: the number of the position, a text, and whether all is done.
    /// </summary>
    public interface IUpdateProgressState
    {
        int Index { get; }

        string Info { get; }

        bool Finished { get; }
    }

    /// <summary>
    /// The outcome of an update.
    /// </summary>
    public interface IOutdatedPositionUpdateProgressSummary
    {
        bool Successfull { get; }

        IEnumerable<Exception> Exceptions { get; }

        IEnumerable<IUpdatedPosition> UpdatedPositions { get; }
    }

    /// <summary>
    /// Calculates outdated positions again and reports each step.
    /// </summary>
    public interface IOutdatedPositionUpdateProgress
    {
        IOutdatedPositionUpdateProgressSummary Start(IEnumerable<IOutdatedPosition> outdatedPositions, IProgress<IUpdateProgressState> reporter = null);

        Task<IOutdatedPositionUpdateProgressSummary> StartAsync(IEnumerable<IOutdatedPosition> outdatedPositions, IProgress<IUpdateProgressState> reporter = null);
    }

    /// <summary>
    /// Puts the updated positions into the data.
    /// </summary>
    public interface IUpdatedPositionApplyProgress
    {
        void Apply(IOutdatedPositionUpdateProgressSummary updateProgressSummary);
    }

    /// <summary>
    /// Runs the whole update of a structure's outdated positions.
    /// </summary>
    public interface IResultUpdateProcess
    {
        void Start(StructureData data);
    }
}
