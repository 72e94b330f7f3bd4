/*
 * Simulates a position update without calculating anything. Start walks the given positions and
 * reports a validation step and a calculation step for each, sleeping the configured duration
 * after each report. It then reports completion and returns a successful summary that holds no
 * updated positions. StartAsync runs the same work on a task after an initial report and a
 * StartDelay pause.
 */
namespace SOLRITO.Project.Update.Mock
{
    using ASFrame.Extensions;
    using SellaVia.Data;
    using SellaVia.Data.Update;
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Threading;
    using System.Threading.Tasks;

    internal sealed class OutdatedPositionUpdateProgress : IOutdatedPositionUpdateProgress
    {
        public OutdatedPositionUpdateProgress()
        {
        }

        /// <summary>
        /// Pause applied once in StartAsync before Start begins; it is zero unless set.
        /// </summary>
        public TimeSpan StartDelay { get; set; }

        public TimeSpan ValidationDuration { get; set; }

        public TimeSpan CalculationDuration { get; set; }

        public IOutdatedPositionUpdateProgressSummary Start(IEnumerable<IOutdatedPosition> outdatedPositions, IProgress<IUpdateProgressState> reporter = null)
        {
            // Materialized once so that Count and indexing both read a single enumeration.
            var listOfOutdatedPositions = outdatedPositions.ToList();
            for (int index = 0; index < listOfOutdatedPositions.Count; index++)
            {
                string stateInfo = string.Format(Properties.Resources.ValidatePosition0, listOfOutdatedPositions[index].Original.Text);
                // Both steps of a position share its one-based index, so the two reports for the
                // first position both carry index 1.
                this.Report(reporter, index + 1, stateInfo);
                Thread.Sleep(this.ValidationDuration);

                stateInfo = string.Format(Properties.Resources.CalculatePosition0, listOfOutdatedPositions[index].Original.Text);
                this.Report(reporter, index + 1, stateInfo);
                Thread.Sleep(this.CalculationDuration);
            }

            // Completion is reported with index 0 and Finished set, and the returned summary's
            // list is always empty.
            this.Report(reporter, 0, Properties.Resources.Finished, true);
            return new OutdatedPositionUpdateProgressSummary(true, null, new List<IUpdatedPosition>());
        }

        public Task<IOutdatedPositionUpdateProgressSummary> StartAsync(IEnumerable<IOutdatedPosition> outdatedPositions, IProgress<IUpdateProgressState> reporter = null)
        {
            return Task<IOutdatedPositionUpdateProgressSummary>.Factory.StartNew(() => 
                {
                    this.Report(reporter, 0, Properties.Resources.Startet + "...");
                    Thread.Sleep(this.StartDelay);
                    return this.Start(outdatedPositions, reporter);
                });
        }

        private void Report(IProgress<IUpdateProgressState> progress, int index, string info, bool isFinished = false)
        {
            if (progress != null)
            {
                var progressInfo = new UpdateProgressState() { Index = index, Info = info, Finished = isFinished };
                progress.Report(progressInfo);
            }
        }
    }
}
