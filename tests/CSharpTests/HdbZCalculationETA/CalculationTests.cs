/*
 * Runs the ETA calculations directly on one fixed case: a 400 x 400 mm column in a 300 mm
 * cast-in-situ slab with d = 250 and no openings. Only design code, concrete and the reinforcement
 * ratio roh vary between tests. Each test fills the inputs through the Position helper, calls
 * Start and reads IsOk and ErrorID.
 */
using HdbZ.Calculation.ETA;
using SOLRITO.Contracts.EnumDictionary;
using Xunit;

namespace HdbZ.Calculation.ETA.Tests
{
    public class CalculationTests
    {
        /// <summary>
        /// Returns the same object it was given, typed as the caller's subclass, so members
        /// specific to EU or NOR stay reachable without a cast.
        /// </summary>
        private static T Position<T>(T calculation, string designCode, string concrete, double roh) where T : CalculationBase
        {
            calculation.DesignCode = designCode;
            calculation.Concrete = concrete;
            calculation.GeoCase = 1;
            calculation.a = 400;
            calculation.b = 400;
            calculation.h = 300;
            calculation.d = 250;
            calculation.SlabType = SlabTyp.CastInSituSlab;
            calculation.roh = roh;
            calculation.Openings = new SOLRITO.Project.OpeningList();
            calculation.IsDataWritingBack = true;
            return calculation;
        }

        [Fact]
        public void EU_ReinforcementRatioAboveTheMaximum_EndsInError1100()
        {
            var eu = Position(new CalculationEU(), "ETA", "C30/37", 2.5);

            eu.Start();

            // max_roh is 2 % outside ETAD.
            Assert.Equal(2.0, eu.max_roh);
            Assert.False(eu.IsOk);
            Assert.Equal(1100, eu.ErrorID);
        }

        [Fact]
        public void NOR_MinimumRatioByHand_RatioBelowItEndsInError100()
        {
            var nor = Position(new CalculationNOR(), "ETANOR", "B35", 0.165);

            // fctm = round(0.3 * 35^(2/3), 1) = 3.2; max(0.26 * 3.2 / 500 * 1000 d, 1.3 d) / d / 10
            // = 0.1664, rounded up to 0.17 %.
            Assert.Equal(0.17, nor.MinRoh_NA9_3_1_1, 9);

            nor.Start();

            Assert.False(nor.IsOk);
            Assert.Equal(100, nor.ErrorID);
        }
    }
}
