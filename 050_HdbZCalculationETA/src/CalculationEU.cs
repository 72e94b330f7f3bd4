/*
 * Runs the punching shear check in a fixed order and exposes its intermediate values as read-only
 * results. Calculation computes the resistances and stops early when a check fails. Only after a
 * full pass does it size the minimum bar length and refresh the design-code data. Subclasses
 * override single steps such as SetConcreteValues or the bar length rule. The result interfaces
 * are implemented on this same object, so InnerPerimeter and OuterPerimeter return this instance
 * and every property reads the fields left by the last Calculation run.
 */
using System;
using System.Linq;
using System.Windows;

using ASFrame.Extensions;

using HdbZ.Contracts;

using SOLRITO.Contracts;
using EnumDictionary = SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Contracts.Calculation;
using SOLRITO.Contracts.Calculation.Perimeter;

using SellaVia.Common;
using SellaVia.Math;
using SellaVia.Measurement;

namespace HdbZ.Calculation.ETA
{
    [Serializable]
    public class CalculationEU : CalculationArrangement, IETAResults, IInnerPerimeterResultETA<EnumDictionary.PerimeterType>, IOuterPerimeterResultETA<EnumDictionary.PerimeterType>
    {
        public CalculationEU()
            : base()
        {
            // Every instance starts with fyk 500. The service-container constructor chains here
            // first, so it keeps that value.
            fyk = 500;
        }

        public CalculationEU(IApplicationService serviceContainer)
            : this()
        {
            base.serviceContainer = serviceContainer;
        }

        /// <summary>
        /// Each early return skips Calculation_Minimum_Bar_Length and DesignCodeCalculationRefresh,
        /// so a failed run does not reach them.
        /// </summary>
        protected override void Calculation()
        {
            Calculation_CRdc();
            Calculation_VRdc();
            // Runs after CRdc and VRdc are computed; VRd_max, u0 and the dynamic values are only
            // computed when this check passes.
            if (!IsSingleFoundationlsAcritOK())
            {
                return;
            }
            Calculation_VRd_max();
            Calculation_VRd_max_u0();
            Calculation_Dynamic();

            if (IsShearReinforcementNecessary())
            {
                // When SwitchToHDB returns true, the run ends here, before any of the
                // reinforcement checks.
                if (SwitchToHDB())
                {
                    return;
                }
                if (!IsVEdLittleEqualVRdmaxOK())
                {
                    return;
                }
                if (!IsConstructiveReinforcementForDynamicsOK())
                {
                    return;
                }
                // The name is set before Get_erfls, so it is in place even when the required ls
                // cannot be found and the run stops.
                SetHdbzName();
                if (!Get_erfls())
                {
                    return;
                }
                Calculation_Arrangement();
            }
            else
            {
                // Clearing the flag sends the bar length step into its no-reinforcement branch,
                // for example the 2·d or 3·d lengths in CalculationD.
                m_Is_As_necessary = false;
            }

            Calculation_Minimum_Bar_Length();
            DesignCodeCalculationRefresh();
        }

        /// <summary>
        /// Any design code other than ETAD uses MinRoh_NA9_3_1_1 for all three minima and always
        /// passes; only ETAD runs the inherited check.
        /// </summary>
        protected override bool RohGreaterEqualMinRoh_MinMoments()
        {
            if (!DesignCode.Equals("ETAD"))
            {
                m_min_roh_Mx = MinRoh_NA9_3_1_1;
                m_min_roh_My = m_min_roh_Mx;
                m_min_roh_M = m_min_roh_Mx;

                return true;
            }

            return base.RohGreaterEqualMinRoh_MinMoments();
        }

        public Boolean IsReinforcementRequired
        {
            get { return m_Is_As_necessary; }
        }

        #region IETAResults Members
        public IETALoadIncreaseResults LoadIncreaseResults
        {
            // No load increase results are produced, so callers get null.
            get { return null; }
        }

        public IInnerPerimeterResultETA<EnumDictionary.PerimeterType> InnerPerimeter
        {
            get { return this; }
        }

        public IOuterPerimeterResultETA<EnumDictionary.PerimeterType> OuterPerimeter
        {
            get { return this; }
        }

        public Double kappa
        {
            get { return m_kappa; }
        }

        public Double VEd_x_BetaFactor
        {
            get { return m_VEdInput * BetaFactor; }
        }

        public Double VRdmax_u0
        {
            get { return m_VRd_max_u0; }
        }

        public Double ShearSlenderness
        {
            // For m_ax 0.6 and d 0.2 the ratio is 3.
            get { return m_ax / d; }
        }

        public String VRdmax_u0_Formula
        {
            get
            {
                // A single foundation with automatic sigma0 is checked first because it is also matched by the
                // later single-foundation test.
                if (SlabType == EnumDictionary.SlabTyp.SingleFoundation && m_IsSigma0Auto)
                {
                    // {0:0.0} prints 0.4 as 0.4, and {1} inserts the middle dot (code point 183)
                    // between factors. The BOT and SYM tags pass through unchanged.
                    return string.Format("V</BOT/Rd,max,u0/> = {0:0.0} {1} </SYM/n/> {1} f</BOT/cd/> {1} u</BOT/0/> {1} d / (1 - A</BOT/St,u0/> / (l</BOT/x/> {1} l</BOT/y/>))", 0.4, System.Char.ConvertFromUtf32(183));
                }

                if (SlabType == EnumDictionary.SlabTyp.BottomPlate || SlabType == EnumDictionary.SlabTyp.SingleFoundation)
                {
                    return string.Format("V</BOT/Rd,max,u0/> = {0:0.0} {1} </SYM/n/> {1} f</BOT/cd/> {1} u</BOT/0/> {1} d + A</BOT/St,u0/> {1} </SYM/s/></BOT/0/>", 0.4, System.Char.ConvertFromUtf32(183));
                }

                return string.Format("V</BOT/Rd,max,u0/> = {0:0.0} {1} </SYM/n/> {1} f</BOT/cd/> {1} u</BOT/0/> {1} d", 0.4, System.Char.ConvertFromUtf32(183));
            }
        }

        public Boolean IsDynamicsCalculated
        {
            get
            {
                // Dynamic values count as calculated only when VEddynMax exceeds 0.1, so a zero or
                // tiny dynamic load reports none.
                return VEddynMax > 0.1;
            }
        }

        public Double DynUCritValue1
        {
            // Loads and resistances enter as absolute values. For beta 1.1, VEddynMax 200 and a
            // resistance product of 400, the result is 0.55.
            get { return System.Math.Abs(m_Beta_dynFak * VEddynMax) / System.Math.Abs(m_vRd_ct_m_crit * m_ucrit); }
        }

        public Double DynUCritValue2
        {
            // Capped at 0.9: a ratio of 0.5 gives 0.5 + 0.225 = 0.725, and any ratio above about
            // 0.889 gives 0.9.
            get { return System.Math.Min(0.9, 0.5 + 0.45 * (System.Math.Abs(m_Beta_dynFak * VEddynMin) / System.Math.Abs(m_vRd_ct_m_crit * m_ucrit))); }
        }

        double IETAResults.MinRho_NA9_3_1_1
        {
            get
            {
                return MinRoh_NA9_3_1_1;
            }
        }

        public Double BetaRed
        {
            get { return m_BETA_red; }
        }

        public Boolean IsUaRequired
        {
            get { return m_IsUaRequired; }
        }

        /// <summary>
        /// In this class the ua dynamic values and the dynamic beta reduction are fixed at 0, and
        /// the dynamic basis is fixed at base_1.
        /// </summary>
        public Double DynUaValue1
        {
            get { return 0; }
        }

        public Double DynUaValue2
        {
            get { return 0; }
        }

        public EnumDictionary.QdynBasis BaseDyn
        {
            get { return EnumDictionary.QdynBasis.base_1; }
        }

        public Double BetaDynRed
        {
            get { return 0; }
        }

        public double VRdMaxPreFactor
        {
            get { return m_VRdMaxPreFactor; }
        }

        public Double MaxRho
        {
            get { return max_roh; }
        }

        public double MinRhoMoments
        { get { return m_min_roh_M; } }

        public double MinRhoMomentsX
        { get { return m_min_roh_Mx; } }

        public double MinRhoMomentsY
        { get { return m_min_roh_My; } }

        public Double Rho
        {
            get { return roh_crit; }
        }

        EnumDictionary.PerimeterType IInnerPerimeterResultETA<EnumDictionary.PerimeterType>.PerimeterType_Acrit
        {
            get { return InnerPerimeterType_Acrit; }
        }

        public double u0
        {
            get { return m_u0; }
        }

        public Double u1
        {
            get { return m_ucrit; }
        }

        public Double ls_ACrit
        {
            get { return m_ls_Acrit; }
        }

        public double ucrit_ls_ACrit
        {
            get
            {
                return m_ucrit_ls_Acrit;
            }
        }

        public Double vmin_Factor
        {
            get { return m_min_vRd_ct_Factor; }
        }

        public Double CRdc
        {
            get { return m_CRdc_ucrit; }
        }

        public Double CRdc_VRdMax
        {
            get { return m_CRdc_VRdMax; }
        }

        public Double ACrit
        {
            get { return m_Acrit; }
        }

        public Double VRdcAddDeltaVEd
        {
            get
            {
                // The sigma0 term is scaled by BetaFactor and, for a ground slab, by the reduction
                // factor; a slab type not listed returns 0.
                switch (SlabType)
                {
                    case EnumDictionary.SlabTyp.CastInSituSlab:
                    case EnumDictionary.SlabTyp.PrefabricatedSlab:
                        return VRdc + (m_Acrit * m_SIGMA_0 * BetaFactor);
                    case EnumDictionary.SlabTyp.SingleFoundation:
                        return m_VRdc_1_1 + (m_Acrit * m_SIGMA_0 * BetaFactor);
                    case EnumDictionary.SlabTyp.BottomPlate:
                        return VRdc + (m_SIGMA_0_RedFactor * m_Acrit * m_SIGMA_0 * BetaFactor);
                }
                return 0;
            }
        }

        public Double vRdc_HDBZ_m2
        {
            get { return m_vRdc_HDBZ_m2; }
        }

        public Double VRdc_HDBZ_AddDeltaVEd
        {
            get
            {
                switch (SlabType)
                {
                    case EnumDictionary.SlabTyp.CastInSituSlab:
                    case EnumDictionary.SlabTyp.PrefabricatedSlab:
                        return VRdc_HDBZ + (m_Acrit * m_SIGMA_0 * BetaFactor);
                    case EnumDictionary.SlabTyp.SingleFoundation:
                        // A single foundation divides by the share of the area outside Acrit instead of adding a
                        // sigma0 term; Acrit equal to lx·ly divides by zero.
                        return (VRdc_HDBZ / (1 - (m_Acrit / (m_lx * m_ly))));
                    case EnumDictionary.SlabTyp.BottomPlate:
                        return VRdc_HDBZ + (m_SIGMA_0_RedFactor * m_Acrit * m_SIGMA_0 * BetaFactor);
                }
                return 0;
            }
        }

        /// <summary>
        /// The outer perimeter reports the same inner perimeter type as the inner result.
        /// </summary>
        EnumDictionary.PerimeterType IOuterPerimeterResultETA<EnumDictionary.PerimeterType>.PerimeterType_Acrit
        {
            get { return InnerPerimeterType_Acrit; }
        }

        public Double CRdc_a
        {
            get { return m_CRdc_a; }
        }

        public Double vRdc_a_m2
        {
            // The cube root of roh_crit·fck is scaled by CRdc_a and kappa_a. A product of 8 gives
            // a cube root of 2, so the value is 2·m_CRdc_a·m_kappa_a.
            get { return m_CRdc_a * m_kappa_a * (System.Math.Pow(roh_crit * fck, 1.0d / 3.0d)); }
        }

        public Double vmin_a_m2
        {
            // m_min_vRd_ct_m_a is divided by d to give the minimum that vRdc_a_prov_m2 compares
            // against.
            get { return m_min_vRd_ct_m_a / d; }
        }

        public Double vRdc_a_prov_m2
        {
            // The larger of the computed value and the minimum is the one provided.
            get { return System.Math.Max(vRdc_a_m2, vmin_a_m2); }
        }

        public Double VRdc_a
        {
            get { return m_VRdc_a; }
        }

        public Double Acrit_lsw
        {
            get { return m_Acrit_lsw; }
        }

        public Double VRdc_aAddDeltaVEd
        {
            get
            {
                // Cast-in-situ and prefabricated slabs get no sigma0 term here, unlike
                // VRdcAddDeltaVEd. Slab types not listed return 0.
                switch (SlabType)
                {
                    case EnumDictionary.SlabTyp.CastInSituSlab:
                    case EnumDictionary.SlabTyp.PrefabricatedSlab:
                        return m_VRdc_a;
                    case EnumDictionary.SlabTyp.SingleFoundation:
                        if (IsSigma0Auto)
                        {
                            // Automatic sigma0 divides by the share of lx·ly outside Acrit_lsw.
                            // For Acrit_lsw 1 on a 2 by 2 foundation, the result is m_VRdc_a /
                            // 0.75.
                            return m_VRdc_a / (1 - m_Acrit_lsw / (m_lx * m_ly));
                        }

                        return m_VRdc_a + (m_Acrit_lsw * m_SIGMA_0);
                    case EnumDictionary.SlabTyp.BottomPlate:
                        if (UseBottomPlateWithBETA_red)
                        {
                            // With UseBottomPlateWithBETA_red the sigma0 term is scaled by
                            // m_BETA_red; otherwise it is added in full.
                            return m_VRdc_a + (m_Acrit_lsw * m_SIGMA_0 * m_BETA_red);
                        }
                        return m_VRdc_a + (m_Acrit_lsw * m_SIGMA_0);
                }
                return 0;
            }
        }

        /// <summary>
        /// Required and available ls both report m_erf_ls, and both u values report m_ua.
        /// </summary>
        public Double LsReq
        {
            get { return m_erf_ls; }
        }

        public Double LsAvailable
        {
            get { return m_erf_ls; }
        }

        public Double UReq
        {
            get { return m_ua; }
        }

        public Double UAvailable
        {
            get { return m_ua; }
        }

        public Double VEdM
        {
            get { return m_vEdcrit_m; }
        }

        public Double VRdCtM
        {
            // The ratio m_vRd_ct_m_crit / m_dm_crit is multiplied by 1000; for 0.5 / 0.2 the
            // result is 2500.
            get { return (m_vRd_ct_m_crit / m_dm_crit) * 1000; }
        }

        public Double VEd_DIV_AF
        {
            // The input load is divided by lx·ly; for 800 over a 2 by 2 area the result is 200.
            get { return VEdInput / (m_lx * m_ly); }
        }
        #endregion
    }
}
