/*
 * Core variant that sets alphaCC to 1.0, derives a tensile strength value fctm from the concrete
 * designation, uses it for the minimum shear reinforcement, and applies its own limits on stud
 * spacing.
 */
namespace SOLRITO.Calculation.Kernel.SOLMENIA
{
    using System;
    using System.Text.RegularExpressions;

    using SOLRITO.Contracts;

    internal class HDBSCalculationETAACore : HDBSCalculationETACore
    {
        #region Fields

        /// <summary>
        /// Stays 0 until Concrete is set to a designation whose second number appears in the table
        /// below.
        /// </summary>
        private double m_fctm;

        #endregion

        #region Constructors and Destructors

        public HDBSCalculationETAACore(IApplicationService serviceContainer, IServiceProvider serviceProvider, bool isLeftSlab)
            : base(serviceContainer, serviceProvider, isLeftSlab)
        {
            this.alphaCC = 1.0;
        }

        #endregion

        #region  Properties

        public override string Concrete
        {
            get
            {
                return base.Concrete;
            }

            set
            {
                base.Concrete = value;
                // Example: "C 30/37" matches with group 2 = "37", which gives fctm 2.9. If the
                // string does not match, or the number is not listed, m_fctm keeps its previous
                // value.
                string patternconcrete = @"C *(\d{2}) *\/ *(\d{2})";
                Match matchconcrete = Regex.Match(this.Concrete, patternconcrete);

                switch (matchconcrete.Groups[2].Value)
                {
                    case "15":
                        this.m_fctm = 1.6;
                        break;
                    case "20":
                        this.m_fctm = 1.9;
                        break;
                    case "25":
                        this.m_fctm = 2.2;
                        break;
                    case "30":
                        this.m_fctm = 2.6;
                        break;
                    case "37":
                        this.m_fctm = 2.9;
                        break;
                    case "45":
                        this.m_fctm = 3.2;
                        break;
                    case "50":
                        this.m_fctm = 3.5;
                        break;
                    case "55":
                        this.m_fctm = 3.8;
                        break;
                    case "60":
                        this.m_fctm = 4.1;
                        break;
                }
            }
        }
        #endregion

        #region Methods

        protected override void Calculation_Aswmin()
        {
            // Example: with fctm 2.9 and fsd 435, 0.15 × 2.9 / (435 × 1.15) × 1,000,000 = 0.435 /
            // 500.25 × 1,000,000 ≈ 869.6.
            this.m_min_As_sw_m2 = 0.15 * this.m_fctm / (this.m_fsd * 1.15) * 1000000;
        }

        protected override void SetSaSbMax(ref double sa_max, ref double sb_max)
        {
            // Unlike the ETA base, sa_max stays 0.75 × dm at every depth. Example: dm 300 gives
            // sb_max 450 and sa_max 225.
            sb_max = Math.Min(1.5 * this.m_dm, 600.0);
            sa_max = 0.75 * this.m_dm;
        }
        #endregion
    }
}
