using System;
using ASFrame.Extensions;
using HdbZ.Calculation.ETA;
using HdbZ.Calculation.Factories;
using SellaVia.Measurement;
using SOLRITO.Contracts;
using SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Project;
using Xunit;

namespace HdbZ.Calculation.Tests
{
    public class CalculationStrategyProviderTests
    {
        private readonly ApplicationServices services = new ApplicationServices(ApplicationRuntime.Production);
        private readonly HDBPosition position;
        private readonly ICalculationStrategyProvider provider;

        // The provider as 005 makes it for an HDB-Z position, on the view controller's model: a
        // 400 x 400 inner column, h = 300 mm, dm = 250 mm, C30/37, VEd = 600 kN.
        public CalculationStrategyProviderTests()
        {
            services.LoadServices(new[] { typeof(ApplicationServices).Assembly });
            position = (HDBPosition)((IServiceProvider)services).GetService<IViewController>().Model;
            position.Common.Product = EProduct.HdbZ;
            position.Arrangement.Art = HDBArt.HDBZ;
            position.Common.DesignCode = "ETA";
            position.Geometry.Column.set_a(Linear.mm, 400);
            position.Geometry.Column[Linear.mm] = 400;
            position.Geometry.Slab.h[Linear.mm] = 300;
            position.Geometry.Slab.dm[Linear.mm] = 250;
            position.Geometry.Slab.Concrete = "C30/37";
            position.Loads.StaticLoad.set_VEd(Pointload.kN, 600);
            provider = CalculationStrategyProviderFactory.GetCalculationStrategyProvider(services, position);
            provider.Attach();
        }

        [Fact]
        public void TheInputIsCopiedIntoTheEUCalculationWhoseRatioCheckEndsInError1100()
        {
            ((rhoSimple)position.Geometry.Slab.RhoProvider).Rho = 2.5;
            ((ETAOption)position.Options.Current).IsSoilPressureIterative = true;

            provider.StartCalculation();

            var eta = Assert.IsType<CalculationEU>(provider.CalculationStrategy);
            Assert.Equal(new[] { 400.0, 400, 300, 250, 2.5 }, new[] { eta.a, eta.b, eta.h, eta.d, eta.roh });
            Assert.Equal(600000, eta.VEd, 6);
            Assert.True(eta.IsSoilPressureIterative);
            // max_roh is 2 % outside ETAD.
            Assert.False(eta.IsOk);
            Assert.Equal(1100, eta.ErrorID);
        }

        [Fact]
        public void ANewDesignCodeSelectsItsCalculationAndACodeWithoutOneNone()
        {
            position.Common.DesignCode = "ETANOR";
            Assert.IsType<CalculationNOR>(provider.CalculationStrategy);

            position.Common.DesignCode = "EC2D";
            Assert.Null(provider.CalculationStrategy);
            provider.StartCalculation();
            Assert.Null(provider.Status);
        }
    }
}
