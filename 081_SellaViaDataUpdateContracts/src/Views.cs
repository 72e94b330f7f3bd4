using System;
using System.Collections.Generic;

namespace SellaVia.Data.Update
{
    /// <summary>
    /// The views of an update.
    /// </summary>
    public interface IViewController
    {
        /// <summary>Shows the outdated positions; false cancels the update.</summary>
        bool ShowOverview(IEnumerable<IOutdatedPosition> outdatedPositions);

        IUpdateProgressView CreateUpdateProgressView(IEnumerable<IOutdatedPosition> outdatedPositions);

        /// <summary>Shows the positions whose results changed.</summary>
        void ShowApplySummaryView(IEnumerable<IUpdatedPosition> updatedPositions);
    }

    /// <summary>
    /// Shows the progress of an update as its Reporter receives it.
    /// </summary>
    public interface IUpdateProgressView
    {
        IProgress<IUpdateProgressState> Reporter { get; }

        void Show(bool modal);
    }
}
