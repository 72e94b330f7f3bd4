/*
 * Checks the steel shear head service's selection on a fixed position. Select sets the head type
 * and the load, runs Selection and returns the names of the allowed heads. Those depend on the
 * slab height and covers, the column size, openings, the unit case and the catalogue data. One
 * test writes a user copy of the catalogue to check that it reads the same under a decimal comma
 * culture.
 */
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using ASFrame.Extensions;
using SellaVia.Measurement;
using SOLRITO.Contracts;
using SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Project;
using SOLRITO.SteelShearHead;
using Xunit;

namespace SOLRITO.SteelShearHead.Tests
{
    public class SteelShearHeadSelectionTests
    {
        private readonly ISteelShearHeadService service;
        private readonly HDBPosition position;

        // The service as the program finds it, reading the catalogues shipped beside its assembly,
        // and the position of the view controller it selects for: a 300 x 300 inner column in a
        // 250 mm slab, dm = 200 mm, c = 30 mm.
        public SteelShearHeadSelectionTests()
        {
            var services = new ApplicationServices(ApplicationRuntime.Production);
            // Both assemblies are loaded so that the service and the view controller are found the
            // way the program finds them.
            services.LoadServices(new[] { typeof(ApplicationServices).Assembly, typeof(SteelShearHeadServiceFactory).Assembly });
            service = ((IServiceProvider)services).GetService<ISteelShearHeadService>();
            position = (HDBPosition)((IServiceProvider)services).GetService<IViewController>().Model;
            position.Common.UnitCase = 1;
            position.Geometry.Column.set_a(Linear.mm, 300);
            position.Geometry.Column[Linear.mm] = 300;
            position.Geometry.Slab.h[Linear.mm] = 250;
            position.Geometry.Slab.dm[Linear.mm] = 200;
            position.Geometry.Slab.DmY[Linear.mm] = 200;
            // The c = 30 from the comment above is set through StealShearHead's indexer.
            position.StealShearHead[Linear.mm] = 30;
        }

        private string[] Select(HDBArt art, double vEd)
        {
            position.Arrangement.Art = art;
            position.Loads.StaticLoad.set_VEd(Pointload.kN, vEd);
            // Selection fills AllowableSteelShearHeads, which is read right after it.
            service.Selection();
            return service.AllowableSteelShearHeads.Select(n => n.Name).ToArray();
        }

        [Fact]
        public void HeadsWhoseResistanceCoversTheLoadAreSelectedAndNoneAboveEveryHead()
        {
            // No opening: the AN family; heads of h <= 250 - 30 - 80 = 140 and minCol <= 300.
            Assert.Equal(new[] { "AN 120", "AN 140" }, Select(HDBArt.Europilz, 400));
            Assert.Equal(new[] { "AN 140" }, Select(HDBArt.Europilz, 600));
            // One kN above 600 leaves no head, and Selection then returns false.
            Assert.Empty(Select(HDBArt.Europilz, 601));
            Assert.False(service.Selection());
            // GetSteelShearHead finds a catalogue head by name whatever the last selection held.
            Assert.Equal("DN 140", service.GetSteelShearHead("DN 140").Name);
        }

        [Fact]
        public void AnOpeningBesideTheColumnTakesTheHnFamilyWithArmsAcrossColumnAndTwoB()
        {
            // E >= 300 + 2 B: HN 100 (600 >= 500) passes, HN 140 (650 < 700) does not.
            position.StealShearHead.IsOpeningLeft = true;
            // With IsOpeningLeft the HN family replaces AN for the same position.
            Assert.Equal(new[] { "HN 100" }, Select(HDBArt.Europilz, 250));
        }

        [Fact]
        public void HalfenResistanceIsReadAtTheLargestColumnKeyNotAboveTheSmallerSide()
        {
            position.Geometry.Column.set_a(Linear.mm, 350);
            position.Geometry.Column[Linear.mm] = 380;
            position.Geometry.Slab.h[Linear.mm] = 300;
            // min(350, 380) = 350 reads key 300: HSP 120 450 kN, HSP 160 650 kN.
            Assert.Equal(new[] { "HSP 160" }, Select(HDBArt.Halfenpilz, 500));
            Assert.Equal(650, service.AllowableSteelShearHeads[0].Rd.Value(Pointload.kN));
        }

        [Fact]
        public void DuraHeightLimitTakesTheBottomCoverOfAFoundation()
        {
            var rho = new BarCountAndDiameter();
            rho[Linear.mm] = 200;
            rho.set_DiameterX(Linear.mm, 10);
            rho.set_DiameterY(Linear.mm, 10);
            position.Geometry.Slab.RhoProvider = rho;
            position.Geometry.Slab.h[Linear.mm] = 300;
            position.Geometry.Slab.Co[Linear.mm] = 30;
            position.Geometry.Slab.Cu[Linear.mm] = 60;
            // d_bu = 16 (0.08 · 200): heads up to 300 - 30 - (cover + 1.15 · (10 + 10 + 32)) = 180.2
            // with Co in a slab, 150.2 with Cu in a foundation.
            Assert.Equal(new[] { "DURA 120", "DURA 160" }, Select(HDBArt.DURASteelShearHead, 400));
            position.Geometry.Slab.SlabType = SlabTyp.BottomPlate;
            // DURA 160 fits under 180.2 but not under 150.2, so the bottom plate drops it.
            Assert.Equal(new[] { "DURA 120" }, Select(HDBArt.DURASteelShearHead, 400));
        }

        [Fact]
        public void EuropilzUserCopyWithADecimalPointReadsTheSameUnderADecimalCommaCulture()
        {
            string dir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "SOLRITO", "SteelShearHead");
            string userCopy = Path.Combine(dir, "DataSSH.xml");
            string shipped = Path.Combine(Path.GetDirectoryName(typeof(SteelShearHeadServiceFactory).Assembly.Location), "DataSSH.xml");
            Assert.False(File.Exists(userCopy)); // never overwrite a real user copy
            CultureInfo lang = Thread.CurrentThread.CurrentCulture;
            try
            {
                Directory.CreateDirectory(dir);
                // The user copy is the shipped file with one value changed to carry a decimal
                // point.
                File.WriteAllText(userCopy, File.ReadAllText(shipped).Replace("<A>350</A>", "<A>350.5</A>"));
                Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
                // Refresh reads the catalogues again, now from the user copy.
                service.Refresh();
                // de-DE took the point as a thousands separator and read 3505.
                Assert.Equal(350.5, service.GetSteelShearHead("AN 120").A.get_Value(Linear.mm));
                // Refresh must leave the thread's culture as the test set it.
                Assert.Equal("de-DE", Thread.CurrentThread.CurrentCulture.Name);
            }
            finally
            {
                // The culture and the file are restored however the asserts ended.
                Thread.CurrentThread.CurrentCulture = lang;
                File.Delete(userCopy);
            }
        }

        [Fact]
        public void AnotherUnitCaseSelectsNothing()
        {
            // Only unit case 1 is set up for selection; with 2, Selection finds nothing.
            position.Common.UnitCase = 2;
            position.Arrangement.Art = HDBArt.Europilz;
            Assert.False(service.Selection());
        }
    }
}
