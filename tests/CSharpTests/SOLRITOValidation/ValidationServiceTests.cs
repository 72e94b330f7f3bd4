using System;
using System.Linq;
using ASFrame.Extensions;
using SellaVia.Common;
using SellaVia.Measurement;
using SOLRITO.Contracts;
using SOLRITO.Project;
using Xunit;

namespace SOLRITO.Validation.Tests
{
    public class ValidationServiceTests : IDisposable
    {
        private readonly IValidationService service;
        private readonly IViewController controller;
        private readonly IModel original;
        private readonly HDBPosition position = new HDBPosition();

        // The validation service as the view models find it; the position the test makes becomes
        // the view controller's model, and the program's own position returns afterwards.
        public ValidationServiceTests()
        {
            service = ApplicationServices.GetInstance().GetService<IValidationService>();
            controller = ApplicationServices.GetInstance().GetService<IViewController>();
            original = controller.Model;
            position.Common.DesignCode = "ETA";
            position.Common.UnitCase = 1;
            controller.Model = position;
        }

        public void Dispose() => controller.Model = original;

        private string[] Texts(string propertyName) =>
            service.Messages.Where(m => m.PropertyName == propertyName).Select(m => m.Text).ToArray();

        [Fact]
        public void AValueOutOfRangeGetsItsMessageAndMendingTheValueClearsIt()
        {
            Assert.True(service.IsSuccess);

            position.Loads.StaticLoad.set_VEd(Pointload.kN, -10);
            Assert.Equal(new[] { "VEd is lower than 0" }, Texts("StaticLoad.VEd"));
            Assert.Equal(EValidationType.Error, service.Messages.Single(m => m.PropertyName == "StaticLoad.VEd").Type);
            Assert.False(service.IsSuccess);

            position.Loads.StaticLoad.set_VEd(Pointload.kN, 250);
            Assert.Empty(service.Messages);
            Assert.True(service.IsSuccess);
        }

        [Fact]
        public void AnHdbSPositionIsCheckedByItsOwnKernel()
        {
            // cot theta = 1.1 is below the 1.2 of the kernel of an ETAA position ...
            position.Common.DesignCode = "ETAA";
            position.MaterialS.CotTheta = 1.1;
            Assert.Equal(new[] { "is lower than 1.2 (39.8°)." }, Texts("HDBS.Material.CotTheta"));

            // ... while the HDB-S kernel of ETAA allows 1.0 to 2.5, and 1.667 with tiered reinforcement.
            position.Common.UnitCase = (int)EUnitCase.VectorBased;
            Assert.Empty(service.Messages);
            position.MaterialS.IsTieredReinforcement = true;
            position.MaterialS.CotTheta = 2.0;
            Assert.Equal(new[] { "is greater than 1.667 (31.0°)." }, Texts("HDBS.Material.CotTheta"));
        }

        [Fact]
        public void AnHdbSPositionKeepsItsOwnKernelWhenTheDesignCodeServiceIsReplaced()
        {
            // cot theta = 1.1 is allowed by the HDB-S kernel of ETAA, not by its plain kernel.
            position.Common.DesignCode = "ETAA";
            position.Common.UnitCase = (int)EUnitCase.VectorBased;
            position.MaterialS.CotTheta = 1.1;
            Assert.Empty(service.Messages);

            var codes = service.GetType().GetProperty("DesignCodeService");
            var designCodeService = codes.GetValue(service);
            codes.SetValue(service, null);
            codes.SetValue(service, designCodeService);
            Assert.Empty(service.Messages);
        }

        [Fact]
        public void AnEdgeColumnSideBeyondTheSpreadOfInfluenceIsReportedWithItsLimit()
        {
            // ETA, unit case 2, in cm: 6.0 * 20 - Min(30, 3.0 * 20) = 90 for Column.b.
            position.Common.UnitCase = 2;
            position.Geometry.Slab.dm[Linear.mm] = 200;
            position.Geometry.Column.set_a(Linear.mm, 300);
            position.Geometry.Column[Linear.mm] = 1000;
            Assert.Equal(new[] { "is greater than 90 ((6.0 * Slab.dm - [Min(Column.a, 3.0 * Slab.dm)]))" }, Texts("Column.b"));

            position.Geometry.Column[Linear.mm] = 800;
            Assert.Empty(service.Messages);
        }

        [Fact]
        public void AnInnerColumnSideBeyondTwoPointEightDmIsReportedUnderONorm97()
        {
            // ÖNorm97, unit case 4: Column.a = 600 is the larger side and exceeds 2.8 * 200 = 560.
            position.Common.DesignCode = "ÖNorm97";
            position.Common.UnitCase = 4;
            position.Geometry.Slab.dm[Linear.mm] = 200;
            position.Geometry.Column.set_a(Linear.mm, 600);
            position.Geometry.Column[Linear.mm] = 300;
            Assert.Equal(new[] { "is greater than 56 (2.8 * Slab.dm)" }, Texts("Column.a"));
        }

        [Fact]
        public void AnOpeningInsideADuraSteelShearHeadIsAnError()
        {
            position.StealShearHead.IsOpeningInside = true;
            Assert.True(service.IsSuccess);

            position.Arrangement.Art = SOLRITO.Contracts.EnumDictionary.HDBArt.DURASteelShearHead;
            Assert.Equal(new[] { "Special construction: opening in the steel shear head. A special construction is necessary; please contact the technical office staff of Meldator (info)." }, Texts(""));
            Assert.False(service.IsSuccess);
        }

        [Fact]
        public void AnSwePositionAfterAnEtaOneIsCheckedBySwesOwnKernel()
        {
            // The opening in a DURA steel shear head is a check of the ETA kernel only.
            position.Arrangement.Art = SOLRITO.Contracts.EnumDictionary.HDBArt.DURASteelShearHead;
            position.StealShearHead.IsOpeningInside = true;
            Assert.False(service.IsSuccess);

            // SWE is not among the codes the design code service offers: a position opened under
            // it gets the default kernel, and so does one whose code is changed to it.
            var swe = new HDBPosition();
            swe.Common.DesignCode = "SWE";
            swe.Common.UnitCase = 1;
            swe.Arrangement.Art = SOLRITO.Contracts.EnumDictionary.HDBArt.DURASteelShearHead;
            swe.StealShearHead.IsOpeningInside = true;
            controller.Model = swe;
            Assert.Empty(Texts(""));
            Assert.True(service.IsSuccess);

            controller.Model = position;
            Assert.False(service.IsSuccess);
            position.Common.DesignCode = "SWE";
            Assert.True(service.IsSuccess);
        }

        [Fact]
        public void TheMessagesOfTheDependencyRulesJoinTheList()
        {
            position.Geometry.Slab.h[Linear.mm] = 320;
            position.Geometry.Slab.SlabType = SOLRITO.Contracts.EnumDictionary.SlabTyp.BottomPlate;
            Assert.Equal(new[] { "The slab height was set to 500 mm for this slab type." }, Texts("Slab.h"));
            Assert.True(service.HasWarnings);
            Assert.True(service.IsSuccess);
        }
    }
}
