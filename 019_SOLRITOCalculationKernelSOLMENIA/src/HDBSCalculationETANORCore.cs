/*
 * Core variant with alphaCC 0.85 that reads concrete designations of the form "B xx" to set fck,
 * tau_cd and fcd. Its Clear lowers preFactorCRdc to 0.15 when any of three aggregate flags is set.
 * Edge distance comes from the slab width option, or otherwise from a table keyed by rounded fck
 * and truncated diameter. It also supplies its own minimum shear reinforcement formula and spacing
 * limits.
 */
namespace SOLRITO.Calculation.Kernel.SOLMENIA
{
    using System;
    using System.Text.RegularExpressions;

    using ASFrame.Extensions;

    using SOLRITO.Contracts;

    internal class HDBSCalculationETANORCore : HDBSCalculationETACore
    {
        public HDBSCalculationETANORCore(IApplicationService serviceContainer, IServiceProvider serviceProvider, bool isLeftSlab)
            : base(serviceContainer, serviceProvider, isLeftSlab)
        {
            this.alphaCC = 0.85;
        }
        /// <summary>
        /// These three flags are read only in Clear, so a change takes effect on the next Clear.
        /// </summary>
        public bool IsMaximumAggregateSizeD_maxLittle16mm
        {
            get;
            set;
        }
        public bool IsCourseAggregateAmountLittle50Procent
        {
            get;
            set;
        }
        public bool IsSoftRockAsCoarseAggregate
        {
            get;
            set;
        }
        public override string Concrete
        {
            get
            {
                return base.Concrete;
            }

            set
            {
                // The field is assigned directly instead of through base.Concrete, so the base
                // setter's handling does not run for this core.
                this.concrete = value;

                // Example: "B 30" gives fck 30, tau_cd 1.1 and fcd 0.85 × 30 / 1.5 = 17.0. If the
                // string does not match, fck, tau_cd and fcd keep their previous values.
                Match match_fck = Regex.Match(concrete, @"B *(?<fck>\d\d)");
                if (match_fck.Success)
                {
                    this.m_fck = Convert.ToDouble(match_fck.Groups["fck"].Value);

                    switch (match_fck.Groups["fck"].Value)
                    {
                        case "20":
                            m_Tau_cd = 0.9;
                            break;
                        case "25":
                            m_Tau_cd = 1.0;
                            break;
                        case "30":
                            m_Tau_cd = 1.1;
                            break;
                        case "35":
                            m_Tau_cd = 1.2;
                            break;
                        case "45":
                            m_Tau_cd = 1.35;
                            break;
                        // Any other two-digit value, for example "B 40", throws. By then m_fck has
                        // already been overwritten, while fcd has not been updated.
                        default:
                            throw new NotImplementedException(this.concrete);
                    }
                    // Uses the alphaCC of 0.85 set in the constructor.
                    this.m_fcd = alphaCC * m_fck / 1.5;
                }
            }
        }
        public override void Clear()
        {
            base.Clear();
            // The factor is reset on each Clear and set after base.Clear, so it reflects the
            // current flags regardless of earlier runs.
            preFactorCRdc = 0.18;
            if (IsMaximumAggregateSizeD_maxLittle16mm
            || IsCourseAggregateAmountLittle50Procent
            || IsSoftRockAsCoarseAggregate)
            {
                preFactorCRdc = 0.15;
            }
        }

        protected override double GetEdgeDistance(double da)
        {
            // The fixed strip widths return constant distances: 50 for b600 and 0 for b1000. Only
            // the other options use the table.
            switch (m_SlabWidthOption)
            {
                case ESlabWidthOption.b600:
                    return 50.0;
                case ESlabWidthOption.b1000:
                    return 0.0;
                default:
                    string patternconcrete = @"B *(?<fck>\d\d)";
                    Match matchconcrete = Regex.Match(this.concrete, patternconcrete);
                    // fck is rounded so that a parsed strength matches the integer cases. For
                    // example, 30.0 becomes 30.
                    int _fck = (int)Math.Round(this.m_fck, 0);
                    switch (_fck)
                    {
                        case 20:
                        case 25:
                            #region  c20/25
                            // The diameter is truncated to an integer. Example: fck 30 with da 16
                            // returns 170.
                            switch ((int)da)
                            {
                                case 10:
                                    return 120.0;
                                case 12:
                                    return 150.0;
                                case 14:
                                    return 170.0;
                                case 16:
                                    return 200.0;
                                case 18:
                                    return 230.0;
                                case 20:
                                    return 250.0;
                                case 25:
                                    return 310.0;
                            }
                            break;
                           #endregion
                        case 30:
                            #region  c30
                            switch ((int)da)
                            {
                                case 10:
                                    return 110.0;
                                case 12:
                                    return 130.0;
                                case 14:
                                    return 150.0;
                                case 16:
                                    return 170.0;
                                case 18:
                                    return 190.0;
                                case 20:
                                    return 210.0;
                                case 25:
                                    return 260.0;
                            }
                            break;
                            #endregion
                        case 35:
                        case 40:
                            #region  c35/40
                            switch ((int)da)
                            {
                                case 10:
                                    return 90.0;
                                case 12:
                                    return 110.0;
                                case 14:
                                    return 130.0;
                                case 16:
                                    return 150.0;
                                case 18:
                                    return 170.0;
                                case 20:
                                    return 190.0;
                                case 25:
                                    return 230.0;
                            }
                            break;
                            #endregion
                        case 45:
                        case 50:
                            #region  c45/50 und höher
                            switch ((int)da)
                            {
                                case 10:
                                    return 80.0;
                                case 12:
                                    return 100.0;
                                case 14:
                                    return 120.0;
                                case 16:
                                    return 130.0;
                                case 18:
                                    return 150.0;
                                case 20:
                                    return 170.0;
                                case 25:
                                    return 210.0;
                            }
                            break;
                            #endregion
                    }
                    // Reached when fck is not in the table, or when the diameter is not listed for
                    // that strength (for example 24, which Set_select_dA can select). The largest
                    // tabled value, 310, is then returned.
                    return 310.0;
            }
        }
        protected override void Calculation_Aswmin()
        {
            // Example: with fck 30 and fsd 435, 0.1 × √30 / 500.25 × 1,000,000 ≈ 0.5477 / 500.25 ×
            // 1,000,000 ≈ 1094.9.
            this.m_min_As_sw_m2 = 0.1 * Math.Sqrt(this.m_fck) / (this.m_fsd * 1.15) * 1000000;
        }

        protected override void SetSaSbMax(ref double sa_max, ref double sb_max)
        {
            sb_max = Math.Min(1.5 * this.m_dm, 600.0);
            // Example: dm 250 gives sa_max 150 and sb_max 375. The 600 cap on sb_max applies from
            // dm 400 upward.
            sa_max = 0.6 * this.m_dm;
        }
    }
}
