using SOLRITO.Contracts;
using SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Project;
using SellaVia.Measurement;
using Xunit;

namespace SOLRITO.ViewModel.Tests
{
    public class RohOptionDistanceAndDiameterViewModelTests
    {
        [Fact]
        public void OnlyHdbZElementsWarnOfBarsCloserThan120mm()
        {
            var position = new HDBPosition();
            var slab = position.Geometry.Slab;
            slab.h[Linear.mm] = 250;
            slab.Cu[Linear.mm] = 30;
            slab.dm[Linear.mm] = 200;
            slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.BarDistanceAndDiameter;
            var bars = (BarDistanceAndDiameter)slab.RhoProvider;
            bars.set_BarDistanceX(Linear.mm, 100);
            bars.set_BarDistanceY(Linear.mm, 150);
            position.Arrangement.Art = HDBArt.HDBZ;
            ApplicationServices.getSingletonService<IViewController>().Model = position;
            var viewModel = new RohOptionDistanceAndDiameterViewModel();

            // dm 200 mm > 250 - 30 - 30 = 190 mm: only the spacing 100 mm < 120 mm warns.
            Assert.True(viewModel.ReinforcementProposal.IsWarning_Value);
            position.Arrangement.Art = HDBArt.HDB2er3er;
            Assert.False(viewModel.ReinforcementProposal.IsWarning_Value);
            viewModel.detach();
            viewModel.ReinforcementProposal.detach();
        }
    }
}
