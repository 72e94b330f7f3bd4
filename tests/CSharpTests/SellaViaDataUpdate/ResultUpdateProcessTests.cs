/*
 * Runs the result update process over a small tree in which two positions are marked outdated. A
 * confirmed run must swap each one for its recalculated copy in the same slot and back up the
 * file. A declined overview must change nothing, and the summary must list only positions the
 * update changed. Survey decides which positions are outdated, Views records what the process
 * shows and answers the overview, and Recalculation produces the new objects. xUnit builds a new
 * instance for each test, so the fields give every test a fresh tree.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using SellaVia.Data;
using SellaVia.Data.Update;
using Xunit;

namespace SellaVia.Data.Update.Tests
{
    public class ResultUpdateProcessTests
    {
        private sealed class Data : StructureData
        {
            public Data() : base(typeof(Data).Assembly, "SellaViaDataUpdateTests") { }
        }

        private sealed class Survey : IOutdatedPositionSurvey
        {
            /// <summary>
            /// Membership in this set alone makes a position outdated; the constructor adds the two
            /// old positions.
            /// </summary>
            public HashSet<StructurePosition> Outdated = new HashSet<StructurePosition>();
            public bool UpdateNecessary(StructurePosition position) => Outdated.Contains(position);
        }

        private sealed class Views : IViewController, IUpdateProgressView
        {
            /// <summary>
            /// Returned from ShowOverview: true lets the process go on to recalculation, false is
            /// the declined answer the second test uses.
            /// </summary>
            public bool Answer = true;
            public List<IOutdatedPosition> Overview;
            public List<IUpdatedPosition> Summary;
            public IProgress<IUpdateProgressState> Reporter => null;
            public bool ShowOverview(IEnumerable<IOutdatedPosition> outdatedPositions) { Overview = outdatedPositions.ToList(); return Answer; }
            /// <summary>
            /// Returns itself, so one object acts as both the controller and the progress view and
            /// records the summary.
            /// </summary>
            public IUpdateProgressView CreateUpdateProgressView(IEnumerable<IOutdatedPosition> outdatedPositions) => this;
            public void ShowApplySummaryView(IEnumerable<IUpdatedPosition> updatedPositions) { Summary = updatedPositions.ToList(); }
            public void Show(bool modal) { }
        }

        // Recalculates each outdated position as a new, calculated object.
        private sealed class Recalculation : IOutdatedPositionUpdateProgress
        {
            /// <summary>
            /// Counts Start calls, including those made through StartAsync, so a test can show that
            /// no recalculation ran.
            /// </summary>
            public int Runs;
            public IOutdatedPositionUpdateProgressSummary Start(IEnumerable<IOutdatedPosition> outdatedPositions, IProgress<IUpdateProgressState> reporter = null)
            {
                Runs++;
                // Reports success with no exceptions and pairs each outdated position with a new
                // position of status Calculated, so every replacement is a different object from
                // its original.
                return new OutdatedPositionUpdateProgressSummary(true, new Exception[0],
                    outdatedPositions.Select(p => new UpdatedPosition(p, new StructurePosition { Status = PositionStatus.Calculated })).ToList());
            }
            public Task<IOutdatedPositionUpdateProgressSummary> StartAsync(IEnumerable<IOutdatedPosition> outdatedPositions, IProgress<IUpdateProgressState> reporter = null)
                => Task.Run(() => Start(outdatedPositions, reporter));
        }

        private readonly Data m_data = new Data();
        private readonly StructureComponent m_component = new StructureComponent();
        /// <summary>
        /// The constructor builds root → component → (m_current, m_old1), then m_old2 at the root;
        /// only the two old positions are outdated, one nested and one directly under the root.
        /// </summary>
        private readonly StructurePosition m_old1 = new StructurePosition(), m_current = new StructurePosition(), m_old2 = new StructurePosition();
        private readonly Survey m_survey = new Survey();
        private readonly Views m_views = new Views();
        private readonly Recalculation m_recalculation = new Recalculation();

        public ResultUpdateProcessTests()
        {
            m_component.List.Add(m_current);
            m_component.List.Add(m_old1);
            m_data.RootComponent.List.Add(m_component);
            m_data.RootComponent.List.Add(m_old2);
            m_survey.Outdated.Add(m_old1);
            m_survey.Outdated.Add(m_old2);
        }

        /// <summary>
        /// The same survey feeds both the outdated position provider and the process itself.
        /// </summary>
        private ResultUpdateProcess Process(IUpdatedPositionApplyProgress apply)
            => new ResultUpdateProcess(new OutdatedPositionProvider(m_survey), m_survey, m_views, m_recalculation, apply);

        [Fact]
        public void OutdatedPositionsAreUpdatedInTheirSlotsAndTheFileIsBackedUp()
        {
            // GetTempFileName creates an empty file, so the data has an actual file that the
            // process can back up to FileName plus .bak.
            m_data.FileName = Path.GetTempFileName();
            try
            {
                Process(new NoUiApplyProgress()).Start(m_data);

                // The overview lists the nested m_old1 before m_old2, following tree order.
                Assert.Equal(new[] { m_old1, m_old2 }, m_views.Overview.Select(p => p.Original));
                // m_current was not outdated and stays; each old position is replaced at its own
                // index, the replacement gets the old one's parent, and the removed original is
                // left without a parent.
                Assert.Same(m_current, m_component.List[0]);
                Assert.NotSame(m_old1, m_component.List[1]);
                Assert.Same(m_component, m_component.List[1].Parent);
                Assert.NotSame(m_old2, m_data.RootComponent.List[1]);
                Assert.Null(m_old1.Parent);
                Assert.True(File.Exists(m_data.FileName + ".bak"));
            }
            finally
            {
                File.Delete(m_data.FileName);
                File.Delete(m_data.FileName + ".bak");
            }
        }

        [Fact]
        public void DeclinedOverviewLeavesThePositions()
        {
            // Declining the overview stops the process before recalculation, so Runs stays 0 and
            // both originals stay in place.
            m_views.Answer = false;
            Process(new NoUiApplyProgress()).Start(m_data);

            Assert.Equal(0, m_recalculation.Runs);
            Assert.Same(m_old1, m_component.List[1]);
            Assert.Same(m_old2, m_data.RootComponent.List[1]);
        }

        [Fact]
        public void SummaryShowsOnlyChangedPositionsButAllAreSwapped()
        {
            // A position whose status the update kept counts as unchanged.
            m_old1.Status = PositionStatus.Calculated;
            // Positions compare equal when their statuses match; m_old1 already has Calculated, as
            // its recalculation does, so only m_old2 differs from its result.
            var comparer = new ASFrame.Extensions.DelegateEqualityComparer<StructurePosition>((a, b) => a.Status == b.Status);
            Process(new ApplySummaryProgress(m_views, comparer)).Start(m_data);

            // The summary holds only m_old2, yet both originals are replaced in the tree.
            Assert.Equal(new[] { m_old2 }, m_views.Summary.Select(p => p.Original));
            Assert.NotSame(m_old1, m_component.List[1]);
            Assert.NotSame(m_old2, m_data.RootComponent.List[1]);
        }
    }
}
