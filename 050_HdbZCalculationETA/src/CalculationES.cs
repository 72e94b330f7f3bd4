/*
 * Reads fck from the first two-digit number of a C label such as C30/37 and derives fcd from it;
 * the second number is not used. A reduction coefficient applies from fck 55 upward.
 */
using System;
using System.Text.RegularExpressions;

using SOLRITO.Contracts;
using SOLRITO.Contracts.Calculation;

using SellaVia.Common;

namespace HdbZ.Calculation.ETA
{
    [Serializable]
    public class CalculationES : CalculationA
    {
        public CalculationES()
            : base()
        {
        }

        public CalculationES(IApplicationService serviceContainer)
            : this()
        {
            base.serviceContainer = serviceContainer;
        }

        protected override void SetConcreteValues()
        {
            String pattern = "C *(\\d{2}) *\\/ *(\\d{2})";
            Match m = Regex.Match(Concrete, pattern);

            fck = System.Convert.ToDouble(m.Groups[1].Value);

            Double fck_coef = 1;
            if (fck >= 55)
            {
                // For fck 60 the coefficient is 1 / 0.98 ≈ 1.0204, which lowers fcd by about 2%.
                fck_coef = 1 / (1.1 - (fck / 500));
            }
            fcd = 1 * fck / (m_GAMMA_C * fck_coef);
        }
    }
}
