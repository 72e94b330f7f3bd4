using System;
using ASFrame.Extensions;
using SellaVia.Measurement;
using SOLRITO.Calculation.Kernel.SOLMENIA.Factories;
using SOLRITO.Contracts;
using SOLRITO.Contracts.HDBS;
using SOLRITO.Project;
using Xunit;

namespace SOLRITO.Calculation.Kernel.SOLMENIA.Tests
{
    public class CalculationStrategyProviderTests
    {
        private readonly ApplicationServices services = new ApplicationServices(ApplicationRuntime.Production);
        private readonly HDBPosition position;
        private readonly ICalculationStrategyProvider provider;

        // The HDB-S provider as 005 makes it, on the view controller's model: a 200 mm static
        // height slab of C30/37 over a 300 mm intermediate wall, beff = 1 m, 10 kN/m² on both
        // sides and 150 kN/m (left) and 200 kN/m (right) at the support.
        public CalculationStrategyProviderTests()
        {
            services.LoadServices(new[] { typeof(ApplicationServices).Assembly });
            position = (HDBPosition)((IServiceProvider)services).GetService<IViewController>().Model;
            position.Common.UnitCase = 101;
            position.Common.SupportType = ESupportType.IntermediatesSupports;
            IPositionHDBS hdbs = position;
            hdbs.Geometry.Slab.H[Linear.mm] = 250;
            hdbs.Geometry.Slab.D[Linear.mm] = 200;
            hdbs.Geometry.Support.T[Linear.mm] = 300;
            hdbs.Material.Concrete = "C30/37";
            hdbs.Material.RhoL = 1.0;
            hdbs.Material.GrainSize[Linear.mm] = 32;
            hdbs.Loads.Left.VEd[Lineload.kN_m] = 150;
            hdbs.Loads.Right.VEd[Lineload.kN_m] = 200;
            hdbs.Loads.Left.DistributedGdQd[Distributedload.kN_m2] = 10;
            hdbs.Loads.Right.DistributedGdQd[Distributedload.kN_m2] = 10;
            provider = Factories.CalculationStrategyProviderFactory.GetCalculationStrategyProvider(services);
        }

        [Fact]
        public void EC2ComputesBothSidesOfTheIntermediateSupport()
        {
            position.Common.DesignCode = "EC2D";
            provider.Attach();

            provider.StartCalculation();

            var ec2 = Assert.IsAssignableFrom<IEC2ResultHDBS>(provider.CalculationStrategy);
            // VRd,c = 0.15 / 1.5 · k · (ρl · fck)^(1/3) · d · beff with k = 1 + √(200/200) = 2.
            double vRdc = 0.1 * 2 * Math.Pow(1.0 * 30, 1.0 / 3.0) * 200 * 1000;
            Assert.Equal(vRdc, ec2.Left.VRdc, 3);
            Assert.Equal(vRdc, ec2.Right.VRdc, 3);
            // VEd,c = VEd · beff − (t/2 + d) · q · beff = VEd · 1000 − 350 · 0.01 · 1000.
            Assert.Equal(150000 - 3500, ec2.Left.VEdc, 3);
            Assert.Equal(200000 - 3500, ec2.Right.VEdc, 3);
        }

        [Fact]
        public void SIA262ComputesBothSidesOfTheIntermediateSupport()
        {
            position.Common.DesignCode = "SIA 262";
            provider.Attach();

            provider.StartCalculation();

            var sia = Assert.IsAssignableFrom<ISIA262ResultHDBS>(provider.CalculationStrategy);
            // VRd,c = kd · τcd · d · beff, kd = 1 / (1 + 2.2 · md/mRd · d/1000 · kg), kg = 48 / (16 + 32) = 1,
            // τcd = 1.1 N/mm² for C30/37.
            double vRdc = 1.0 / (1.0 + 2.2 * 0.2) * 1.1 * 200 * 1000;
            Assert.Equal(vRdc, sia.Left.VRdc, 3);
            Assert.Equal(vRdc, sia.Right.VRdc, 3);
            // Vd = VEd · beff − (t/2 + d/2) · q · beff = 150 000 − 250 · 0.01 · 1000 stays below VRd,c
            // on the left; on the right 197 500 does not, so Vd is taken again at t/2 + z · cot α,
            // with α = 90°: 200 000 − 150 · 0.01 · 1000.
            Assert.Equal(150000 - 2500, sia.Left.Vd, 3);
            Assert.False(sia.Left.IsReinforcementNessessary);
            Assert.Equal(200000 - 1500, sia.Right.Vd, 3);
            Assert.True(sia.Right.IsReinforcementNessessary);
        }

        [Fact]
        public void ACastInSituSlabEndsTheReinforcedLengthAtItsLineLoad()
        {
            position.Common.DesignCode = "EC2D";
            IPositionHDBS hdbs = position;
            hdbs.Geometry.Slab.SlabType = SOLRITO.Contracts.EnumDictionary.SlabTyp.CastInSituSlab;
            hdbs.Loads.Right.LoadOption = ELoadOption.LineLoad;
            hdbs.Loads.Right.LineGdQd[Lineload.kN_m] = 100;
            hdbs.Loads.Right.LineA[Linear.mm] = 1000;
            provider.Attach();

            provider.StartCalculation();

            var ec2 = Assert.IsAssignableFrom<IEC2ResultHDBS>(provider.CalculationStrategy);
            // Vda = Ad − q · beff · (lA + t/2) − line load · beff = 200 000 − 0.01 · 1000 · 1150 − 100 000.
            Assert.Equal(88500, ec2.Right.Vda, 3);
        }

        [Fact]
        public void ThePanelStripTakesAOneMetreStripWhateverBeffIsEntered()
        {
            position.Common.DesignCode = "EC2D";
            ((IPositionHDBS)position).Geometry.Slab.Beff[Linear.mm] = 2500;
            provider.Attach();

            provider.StartCalculation();

            var ec2 = Assert.IsAssignableFrom<IEC2ResultHDBS>(provider.CalculationStrategy);
            // The default slab width option None (panel strip) calculates with beff = 1000 mm.
            Assert.Equal(0.1 * 2 * Math.Pow(1.0 * 30, 1.0 / 3.0) * 200 * 1000, ec2.Left.VRdc, 3);
        }

        [Fact]
        public void AnEndSupportLeavesTheLeftSideUncalculated()
        {
            position.Common.SupportType = ESupportType.EndSupport;
            position.Common.DesignCode = "EC2D";
            provider.Attach();

            provider.StartCalculation();

            var ec2 = Assert.IsAssignableFrom<IEC2ResultHDBS>(provider.CalculationStrategy);
            Assert.Equal(0, ec2.Left.VEdc);
            // An end support takes the support line at t/3: 200 000 − (100 + 200) · 0.01 · 1000.
            Assert.Equal(200000 - 3000, ec2.Right.VEdc, 3);
        }
    }
}
