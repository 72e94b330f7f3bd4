/*
 * Core variant that fixes its coefficients in the constructor (preFactorCRdc 0.18, alphaCC 1.0,
 * cot theta from 1.0 to 2.5) and overrides the hooks for stud spacing limits, nu, the minimum
 * concrete shear resistance and the HDBS strut angle.
 */
using System;
using System.Linq;

using SOLRITO.Contracts;
using SOLRITO.Contracts.HDBS;


namespace SOLRITO.Calculation.Kernel.SOLMENIA
{
    internal class HDBSCalculationETACore : HDBSCalculationEC2Core
    {
        #region Constructors and Destructors
        public HDBSCalculationETACore(IApplicationService serviceContainer, IServiceProvider serviceProvider, bool isLeftSlab)
            : base(serviceContainer, serviceProvider, isLeftSlab)
        {
            this.preFactorCRdc = 0.18;
            this.alphaCC = 1.0;
            this.cotThetaMin = 1.0;
            this.cotThetaMax = 2.5;
        }

        #endregion

        #region Methods

        protected override void SetSaSbMax(ref double sa_max, ref double sb_max)
        {
            sb_max = Math.Min(1.5 * this.m_dm, 600.0);
            // Example: dm 300 gives sa_max 225 and sb_max 450. dm 400 gives sa_max 200 and sb_max
            // 600.
            sa_max = m_dm < 400 ? 0.75 * this.m_dm : 0.5 * this.m_dm;
        }

        protected override void SetNueValues()
        {
            this.m_nue1 = 0.6 * (1.0 - this.m_fck / 250.0);
        }

        protected override void SetVminValue(double k)
        {
            // Example: k 2, fck 30, dm 200 and beff 1000 give 0.035 × 2.828 × 5.477 × 200 × 1000 ≈
            // 108,400.
            this.m_VRdc_min = 0.035 * Math.Pow(k, 1.5) * Math.Sqrt(this.m_fck) * this.m_dm * this.m_beff;
        }

        protected override void SetcotThetaHDBSValue()
        {
            // The HDBS strut angle is taken directly from the general strut angle, both as
            // cotangent and in radians.
            m_cotThetaHDBS = m_cotTheta;
            m_ThetaHDBS_RAD = m_Theta_RAD;
        }

        protected override double GetNueValue()
        {
            return 0.6 * (1.0 - m_fck / 250.0);
        }
        #endregion
    }
}
