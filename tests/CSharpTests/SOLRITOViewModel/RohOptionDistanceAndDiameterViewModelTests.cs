/*
 * Tests the distance-and-diameter panel against a position set as the shared controller's model
 * before the view model is made. The first test shows that the proposal warning depends on the
 * arrangement type as well as on the slab values. The second walks the slab length unit through
 * mm, cm and m and checks that only the shown texts change. The unit is restored to mm in finally
 * because the measurement service is shared.
 */
using System.Globalization;
using System.Threading;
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
            // dm 200 mm lies above h − Cu − 30 = 190 mm, so the layer check stays quiet and only
            // the bar spacing can warn.
            slab.dm[Linear.mm] = 200;
            slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.BarDistanceAndDiameter;
            var bars = (BarDistanceAndDiameter)slab.RhoProvider;
            // 100 mm in X is below 120 mm; 150 mm in Y is not.
            bars.set_BarDistanceX(Linear.mm, 100);
            bars.set_BarDistanceY(Linear.mm, 150);
            position.Arrangement.Art = HDBArt.HDBZ;
            ApplicationServices.getSingletonService<IViewController>().Model = position;
            var viewModel = new RohOptionDistanceAndDiameterViewModel();

            // dm 200 mm > 250 - 30 - 30 = 190 mm: only the spacing 100 mm < 120 mm warns.
            Assert.True(viewModel.ReinforcementProposal.IsWarning_Value);
            // Only the arrangement type changes, and the same proposal drops its warning, so the
            // spacing rule holds only for HDBZ.
            position.Arrangement.Art = HDBArt.HDB2er3er;
            Assert.False(viewModel.ReinforcementProposal.IsWarning_Value);
            viewModel.detach();
            viewModel.ReinforcementProposal.detach();
        }

        [Fact]
        public void AChangeOfTheSlabLengthUnitKeepsTheBarDiameters()
        {
            Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
            var units = ApplicationServices.getSingletonService<IMeasurementService>();
            var position = new HDBPosition();
            position.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.BarDistanceAndDiameter;
            var bars = (BarDistanceAndDiameter)position.Geometry.Slab.RhoProvider;
            bars.set_DiameterX(Linear.mm, 12);
            bars.set_DiameterY(Linear.mm, 16);
            ApplicationServices.getSingletonService<IViewController>().Model = position;
            // Built while the slab unit is still mm.
            var viewModel = new RohOptionDistanceAndDiameterViewModel();
            try
            {
                // mm, then cm as the view shows it, then m: the diameters stay 12 and 16 mm.
                units.SlabLinearUnit = Linear.cm;
                Assert.Equal("1.2", viewModel.NewBarDiameterX);
                Assert.Equal("1.6", viewModel.NewBarDiameterY);
                // A further switch to m must still leave the stored diameters untouched, as the
                // next asserts check in mm.
                units.SlabLinearUnit = Linear.m;
                Assert.Equal(12, bars.get_DiameterX(Linear.mm), 6);
                Assert.Equal(16, bars.get_DiameterY(Linear.mm), 6);
            }
            finally
            {
                units.SlabLinearUnit = Linear.mm;
                viewModel.detach();
                viewModel.ReinforcementProposal.detach();
            }
        }
    }
}
