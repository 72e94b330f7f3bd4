/*
 * Reads fck from a concrete label of the form B followed by two digits and applies a 0.85 factor
 * to fcd. It sets the ua distance factor to 1 and replaces the minimum reinforcement rule with its
 * own formula. Its moment check always passes after calling GetMinRohM.
 */
using System;
using System.Text.RegularExpressions;

using SellaVia.Common;
using SellaVia.Math;

using SOLRITO.Contracts;
using SOLRITO.Contracts.Calculation;

namespace HdbZ.Calculation.ETA
{
    [Serializable]
    public class CalculationNOR : CalculationEU
    {
        public CalculationNOR()
            : base()
        {
            m_DistanceFactor_ua = 1;
        }

        public CalculationNOR(IApplicationService serviceContainer)
            : this()
        {
            base.serviceContainer = serviceContainer;
        }

        public Boolean IsMaximumAggregateSizeD_maxLittle16mm
        { get; set; }

        public Boolean IsCourseAggregateAmountLittle50Procent
        { get; set; }

        public Boolean IsSoftRockAsCoarseAggregate
        { get; set; }

        private Double m_VRdc_VRdMax_m;

        protected override void SetConcreteValues()
        {
            Match m_NOR = Regex.Match(Concrete, "B *(?<fck>\\d\\d)");
            // For a label such as B35, fck becomes 35; without a match, fck keeps its previous
            // value.
            if (m_NOR.Success)
            {
                fck = System.Convert.ToDouble(m_NOR.Groups["fck"].Value);
            }

            Double fck_coef = 1;
            if (fck >= 55)
            {
                fck_coef = 1 / (1.1 - (fck / 500));
            }
            fcd = 0.85d * fck / (m_GAMMA_C * fck_coef);
        }

        public override Double MinRoh_NA9_3_1_1
        {
            get
            {
                Double fctm = System.Math.Round(0.3 * System.Math.Pow(fck, 2.0 / 3.0), 1);

                // d cancels, so the result is max(0.26·fctm/fyk·1000, 1.3)/10. For fck 30, fctm is
                // 2.9 and with fyk 500 the result is 0.1508 before RoundUp to two places.
                return MathPlus.RoundUp(System.Math.Max(0.26 * fctm / fyk * 1000 * d, 1.3 * d) / d / 10, 2);
            }
        }

        protected override Boolean RohGreaterEqualMinRoh_MinMoments()
        {
            GetMinRohM();
            return true;
        }
    }
}
