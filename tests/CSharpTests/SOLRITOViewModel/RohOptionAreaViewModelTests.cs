/*
 * Checks the area input of the reinforcement panel. Each test first makes an HDBPosition with area
 * input and sets it as the shared controller's model. Only then does it create the view model,
 * which takes no arguments and so finds the position through that controller. Entered areas land
 * in the position's reinfArea provider, and the ratio and the proposal warning follow the slab
 * values.
 */
using System.Globalization;
using System.Threading;
using SOLRITO.Contracts;
using SOLRITO.Project;
using SellaVia.Measurement;
using Xunit;

namespace SOLRITO.ViewModel.Tests
{
    public class RohOptionAreaViewModelTests
    {
        /// <summary>
        /// The effective depth is set in mm for both directions, dm and DmY, so the ratio is the
        /// same in each.
        /// </summary>
        private static HDBPosition NewAreaPosition(double dm)
        {
            var position = new HDBPosition();
            position.Geometry.Slab.dm[Linear.mm] = dm;
            position.Geometry.Slab.DmY[Linear.mm] = dm;
            position.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.Area;
            ApplicationServices.getSingletonService<IViewController>().Model = position;
            return position;
        }

        [Fact]
        public void AnAreaEnteredLandsOnThePositionAndTheRatioFollows()
        {
            // Invariant culture makes the expected ratio text use a point, "0.50".
            Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
            HDBPosition position = NewAreaPosition(200);
            var viewModel = new RohOptionAreaViewModel();

            // The text is read in cm²/m and stored on the position's reinfArea provider.
            viewModel.ax_Value = "10";

            // 10 cm²/m = 1000 mm²/m over d = 200 mm: 1000 / (1000 × 200) × 100 = 0.5 %.
            Assert.Equal(10, ((reinfArea)position.Geometry.Slab.RhoProvider).get_asX(Surface.cm2), 6);
            Assert.Equal("10", viewModel.ax_Value);
            Assert.Equal("0.50", viewModel.px_Value);
            viewModel.detach();
        }

        /// <summary>
        /// The layer warning compares dm with h − Cu − 30 mm.
        /// </summary>
        [Fact]
        public void TheProposalWarnsOfMoreLayersWhereDmIsAtMostHMinusCuMinus30()
        {
            HDBPosition position = NewAreaPosition(180);
            position.Geometry.Slab.h[Linear.mm] = 250;
            position.Geometry.Slab.Cu[Linear.mm] = 30;
            var viewModel = new RohOptionAreaViewModel();

            // Limit 250 - 30 - 30 = 190 mm.
            Assert.True(viewModel.ReinforcementProposal.IsWarning_Value);
            // 200 > 190 mm: the same proposal drops its warning and its text without a new view
            // model.
            position.Geometry.Slab.dm[Linear.mm] = 200;
            Assert.False(viewModel.ReinforcementProposal.IsWarning_Value);
            Assert.Equal(string.Empty, viewModel.ReinforcementProposal.Warning_Value);
            viewModel.detach();
            viewModel.ReinforcementProposal.detach();
        }
    }
}
