/*
 * Checks that the slab length unit of the shared measurement service changes only how bar
 * diameters are shown, never the stored mm values. The position is made the controller's model
 * before the view model is built. The unit is set to cm and restored to mm in finally, because the
 * service is a singleton and a leaked cm would change the texts seen by other tests.
 */
using System.Globalization;
using System.Threading;
using SOLRITO.Contracts;
using SOLRITO.Project;
using SellaVia.Measurement;
using Xunit;

namespace SOLRITO.ViewModel.Tests
{
    public class RohOptionCountAndDiameterViewModelTests
    {
        [Fact]
        public void OpeningThePanelWithTheSlabUnitInCmKeepsTheBarDiameters()
        {
            Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
            var units = ApplicationServices.getSingletonService<IMeasurementService>();
            var position = new HDBPosition();
            // Choosing count and diameter input makes RhoProvider a BarCountAndDiameter, which the
            // next line casts.
            position.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.BarCountAndDiameter;
            var bars = (BarCountAndDiameter)position.Geometry.Slab.RhoProvider;
            bars.set_DiameterX(Linear.mm, 12);
            bars.set_DiameterY(Linear.mm, 16);
            ApplicationServices.getSingletonService<IViewController>().Model = position;
            // Switched before construction, so the view model starts up reading and showing the
            // diameters in cm.
            units.SlabLinearUnit = Linear.cm;
            // Starts as null, so finally can skip detach if the constructor throws.
            RohOptionCountAndDiameterViewModel viewModel = null;
            try
            {
                viewModel = new RohOptionCountAndDiameterViewModel();
                // Construction must not rewrite the stored values: 12 and 16 mm stay 12 and 16 mm.
                Assert.Equal(12, bars.get_DiameterX(Linear.mm), 6);
                Assert.Equal(16, bars.get_DiameterY(Linear.mm), 6);
                // 12 mm shown in cm is 1.2, with a point because of the invariant culture.
                Assert.Equal("1.2", viewModel.NewBarDiameterX);
            }
            finally
            {
                units.SlabLinearUnit = Linear.mm;
                viewModel?.detach();
                viewModel?.ReinforcementProposal.detach();
            }
        }

        [Fact]
        public void AChangeOfTheSlabLengthUnitShowsTheDiameterListInTheNewUnit()
        {
            Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
            var units = ApplicationServices.getSingletonService<IMeasurementService>();
            var position = new HDBPosition();
            position.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.BarCountAndDiameter;
            ApplicationServices.getSingletonService<IViewController>().Model = position;
            var viewModel = new RohOptionCountAndDiameterViewModel();
            try
            {
                // Here the unit changes after construction, so the list must follow the change.
                units.SlabLinearUnit = Linear.cm;
                var entry = viewModel.countDiameter_List[0];
                // The first entry's text must equal its value in cm, formatted with the service's
                // cm format.
                Assert.Equal(entry.Object.Value(Linear.cm).ToString(units.Format(Linear.cm)), entry.Text);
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
