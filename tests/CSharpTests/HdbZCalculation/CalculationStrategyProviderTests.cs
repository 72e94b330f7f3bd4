/*
 * Checks that the calculation strategy provider follows the position's design code while it is
 * attached and stops following it once detached. The helper loads the production application
 * services, takes the position held by the view controller, sets a concrete and the ETA code, and
 * attaches a provider made by the factory. Each test then changes DesignCode and reads
 * CalculationStrategy.
 */
using System;
using ASFrame.Extensions;
using HdbZ.Calculation.ETA;
using HdbZ.Calculation.Factories;
using SOLRITO.Contracts;
using SOLRITO.Project;
using Xunit;

namespace HdbZ.Calculation.Tests
{
    // A whole HDB-Z calculation through 005's calculation service is tested in
    // tests/VBTests/HdbZCalculationETA.
    public class CalculationStrategyProviderTests
    {
        private static ICalculationStrategyProvider AttachedProviderOfAnEtaPosition(out HDBPosition position)
        {
            var services = new ApplicationServices(ApplicationRuntime.Production);
            services.LoadServices(new[] { typeof(ApplicationServices).Assembly });
            position = (HDBPosition)((IServiceProvider)services).GetService<IViewController>().Model;
            position.Geometry.Slab.Concrete = "C30/37";
            position.Common.DesignCode = "ETA";
            var provider = CalculationStrategyProviderFactory.GetCalculationStrategyProvider(services, position);
            // Only an attached provider reacts to later DesignCode changes; the second test shows
            // that Detach ends this.
            provider.Attach();
            return provider;
        }

        [Fact]
        public void ANewDesignCodeSelectsItsCalculationAndACodeWithoutOneNone()
        {
            var provider = AttachedProviderOfAnEtaPosition(out HDBPosition position);
            Assert.IsType<CalculationEU>(provider.CalculationStrategy);

            position.Common.DesignCode = "ETANOR";
            Assert.IsType<CalculationNOR>(provider.CalculationStrategy);

            position.Common.DesignCode = "EC2D";
            // EC2D selects no strategy, so CalculationStrategy is null, and StartCalculation then
            // runs without throwing and leaves Status null.
            Assert.Null(provider.CalculationStrategy);
            provider.StartCalculation();
            Assert.Null(provider.Status);
        }

        [Fact]
        public void ADetachedProviderNoLongerFollowsTheModel()
        {
            var provider = AttachedProviderOfAnEtaPosition(out HDBPosition position);
            provider.Detach();

            position.Common.DesignCode = "ETANOR";
            Assert.IsType<CalculationEU>(provider.CalculationStrategy);
        }
    }
}
