/*
 * Recalculates outdated HDB positions in a fresh application runtime and pairs each original with
 * its recalculated copy. Start creates the runtime, enables its view controller, and then handles
 * each position in turn. It clones the original, applies its design code, loads it into the view
 * controller, runs the calculation, pumps events until the calculation service is idle, and clones
 * the result. Progress goes to the optional reporter with a rising index, and the runtime is
 * disposed before completion is reported.
 */
namespace SOLRITO.Project.Update
{
    using ASFrame.Extensions;
    using SOLRITO.Contracts;
    using SellaVia.Common;
    using IDesignCodeService = SOLRITO.Contracts.IDesignCodeService;
    using IViewController = SOLRITO.Contracts.IViewController;
    using SellaVia.Data;
    using SellaVia.Data.Update;
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Threading.Tasks;

    internal sealed class OutdatedPositionUpdateProgress : IOutdatedPositionUpdateProgress
    {
        private readonly IServiceProvider m_serviceProvider;

        public OutdatedPositionUpdateProgress(IServiceProvider serviceProvider)
        {
            m_serviceProvider = serviceProvider
                .ThrowIfNull(() => serviceProvider);
        }

        public IOutdatedPositionUpdateProgressSummary Start(IEnumerable<IOutdatedPosition> outdatedPositions, IProgress<IUpdateProgressState> reporter = null)
        {
            List<IOutdatedPosition> outdatedPositionsList = outdatedPositions.ToList();
            int index = 0;
            // Index 0 marks runtime creation. Positions then report 1 to Count, and completion
            // reports Count + 1, so three positions give 0, 1, 2, 3, 4.
            this.Report(reporter, index, Properties.Resources.CreateRuntime, false);

            List<IUpdatedPosition> updatedPositions = new List<IUpdatedPosition>();

            // The runtime lives only for the loop and is disposed even if a calculation throws.
            using (var runtime = m_serviceProvider.GetService<IApplicationService>(true).CreateNewRuntime())
            {
                runtime.GetService<IViewController>().Enabled = true;

                for (index = 0; index < outdatedPositionsList.Count; index++)
                {
                    IOutdatedPosition outdatedPosition = outdatedPositionsList[index];
                    HDBPosition newPosition = this.Calculate(runtime, outdatedPosition, index + 1, reporter);
                    updatedPositions.Add(new UpdatedPosition(outdatedPosition, newPosition));
                }
            }

            // After the loop the index equals Count, so the pre-increment yields Count + 1.
            this.Report(reporter, ++index, Properties.Resources.Finished, true);
            return new OutdatedPositionUpdateProgressSummary(true, null, updatedPositions);
        }

        public Task<IOutdatedPositionUpdateProgressSummary> StartAsync(IEnumerable<IOutdatedPosition> outdatedPositions, IProgress<IUpdateProgressState> reporter = null)
        {
            return Task<IOutdatedPositionUpdateProgressSummary>.Factory.StartNew(() =>
            {
                // Started this way, two index-0 reports come before the first position's report.
                this.Report(reporter, 0, Properties.Resources.Startet + "...");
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

        private HDBPosition Calculate(IServiceProvider runtime, IOutdatedPosition outdatedPosition, int currentPositionIndex, IProgress<IUpdateProgressState> reporter)
        {
            var viewController = runtime.GetService<IViewController>();
            var calcService = runtime.GetService<ICalculationService>();
            var designCodeService = runtime.GetService<IDesignCodeService>();

            // Working on a clone leaves the original untouched, so the summary can hold both the
            // old and the new state.
            var position = (HDBPosition)outdatedPosition.Original.Clone();
            string info = string.Format(Properties.Resources.CalculatePosition0, position.Name);
            this.Report(reporter, currentPositionIndex, info);

            designCodeService.SetCodeAsString(position.Common.DesignCode);
            var code = designCodeService.Code as DesignCode;
            code.GetListOfAnchorDiameters(position.Arrangement.Art, position.Geometry.Slab.SlabType);

            viewController.SetModel(position, true);
            viewController.StartCalculation();
            // Spins on the calling thread and pumps pending events, so the calculation started by
            // the view controller can progress and finish.
            while (calcService.IsBusy)
            {
                HdbApplication.DoEvents();
            }

            // Cloned again so the returned position shares no state with the model that the view
            // controller keeps for the next position.
            var newPosition = (HDBPosition)((HDBPosition)viewController.Model).Clone();
            return newPosition;
        }
    }
}
