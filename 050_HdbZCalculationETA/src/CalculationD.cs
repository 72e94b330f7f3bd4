/*
 * Replaces the inherited minimum bar length rule with one built on a directional length added to
 * the column sides, when the booklet flag or the enabled service option asks for it. The
 * directional length depends on slab type, on d, and on m_Is_As_necessary, which Calculation sets
 * earlier. GeoCase then picks how that length is added to a, b, c and e, and a display formula is
 * written next to each length.
 */
using System;

using SOLRITO.Contracts;
using EnumDictionary = SOLRITO.Contracts.EnumDictionary;

using SellaVia.Common;
using SellaVia.Math;

namespace HdbZ.Calculation.ETA
{
    [Serializable]
    class CalculationD : CalculationEU
    {
        public CalculationD(IApplicationService serviceContainer)
            : base(serviceContainer)
        {
        }

        protected override void Calculation_Minimum_Bar_Length()
        {
            // Because && binds tighter than ||, the booklet flag alone selects the article route.
            // The service flags only count when PlusService is non-null and enabled.
            if (CalculationMinimumBarlengthsAccordingBooklet600 || PlusService != null && PlusService.Enabled && PlusService.MinimumBarlengthAccordingToTechnicalArticle)
            {
                Calculation_Minimum_Bar_Length_TechnicalArticle();
            }
            else
            {
                base.Calculation_Minimum_Bar_Length();
            }
        }

        /// <summary>
        /// Sets l_bar_x, l_bar_y and their formula strings. GeoCase 8 and 9 also set the
        /// slab-length value for one direction.
        /// </summary>
        protected void Calculation_Minimum_Bar_Length_TechnicalArticle()
        {
            // Single foundations keep whatever bar lengths were already set.
            if (SlabType == EnumDictionary.SlabTyp.SingleFoundation)
            {
                return;
            }

            double l_directional_element = 0;

            if (SlabType == EnumDictionary.SlabTyp.BottomPlate)
            {
                if (m_Is_As_necessary)
                {
                    // With reinforcement required, the length covers the required ls, the ua
                    // distance factor times d, and one more d. For m_erf_ls 0.5, factor 1.5 and d
                    // 0.2 that gives 0.5 + 0.3 + 0.2 = 1.0.
                    l_directional_element = m_erf_ls + m_DistanceFactor_ua * d + d;
                }
                else if (m_ls_Acrit <= d + 0.0001)
                {
                    l_directional_element = 2 * d;
                }
                else
                {
                    l_directional_element = 3 * d;
                }
            }
            else
            {
                if (m_Is_As_necessary)
                {
                    l_directional_element = m_erf_ls + m_DistanceFactor_ua * d + d;
                }
                else
                {
                    l_directional_element = 3 * d;
                }
            }

            // Cases written with 2· add the length on both sides; the others add it once plus c or
            // e. Any GeoCase not listed leaves the earlier lengths and formulas in place, and the
            // replacements below run on those.
            switch (GeoCase)
            {
                case 1:
                case 10:
                    l_bar_x_Formula = "{0} + 2 * l</BOT/bd/>";
                    l_bar_y_Formula = "{0} + 2 * l</BOT/bd/>";
                    // For a 0.4, b 0.3 and a length of 0.5, l_bar_x is 1.4 and l_bar_y is 1.3.
                    l_bar_x = a + 2 * l_directional_element;
                    l_bar_y = b + 2 * l_directional_element;
                    break;
                case 2:
                    l_bar_x_Formula = "{0} + 2 * l</BOT/bd/>";
                    l_bar_y_Formula = "{0} + l</BOT/bd/>";
                    l_bar_x = a + 2 * l_directional_element;
                    l_bar_y = b + l_directional_element + e;
                    break;
                case 3:
                    l_bar_x_Formula = "{0} + l</BOT/bd/>";
                    l_bar_y_Formula = "{0} + 2 * l</BOT/bd/>";
                    l_bar_x = a + l_directional_element + c;
                    l_bar_y = b + 2 * l_directional_element;
                    break;
                case 4:
                    l_bar_x_Formula = "{0} + l</BOT/bd/>";
                    l_bar_y_Formula = "{0} + l</BOT/bd/>";
                    l_bar_x = a + l_directional_element + c;
                    l_bar_y = b + l_directional_element + e;
                    break;
                case 5:
                    l_bar_x_Formula = "{0} + 2 * l</BOT/bd/>";
                    l_bar_y_Formula = "{0} + 2 * l</BOT/bd/>";
                    l_bar_x = a + 2 * l_directional_element;
                    l_bar_y = l_bar_x;
                    break;
                case 6:
                    l_bar_x_Formula = "{0} + 2 * l</BOT/bd/>";
                    l_bar_y_Formula = "{0} + l</BOT/bd/>";
                    l_bar_x = a + 2 * l_directional_element;
                    l_bar_y = a + l_directional_element + e;
                    break;
                case 7:
                    l_bar_x_Formula = "{0} + l</BOT/bd/>";
                    l_bar_y_Formula = "{0} + l</BOT/bd/>";
                    l_bar_x = a + l_directional_element + c;
                    l_bar_y = a + l_directional_element + e;
                    break;
                case 8:
                    l_bar_x_Formula = "{0} + 2 * l</BOT/bd/>";
                    l_bar_y_Formula = "{0} + 2 * l</BOT/bd/>";
                    l_bar_x = a + l_directional_element;
                    l_bar_y = a + l_directional_element;
                    // Subtracting a back out leaves exactly the directional length.
                    l_bar_x_Slablength = l_bar_x - a;
                    l_bar_x_Slablength_Formula = "{0} + l</BOT/bd/>";
                    break;
                case 9:
                    l_bar_x_Formula = "{0} + 2 * l</BOT/bd/>";
                    l_bar_y_Formula = "{0} + 2 * l</BOT/bd/>";
                    l_bar_x = a + 2 * l_directional_element;
                    l_bar_y = b + l_directional_element;
                    l_bar_y_Slablength = l_bar_y - b;
                    l_bar_y_Slablength_Formula = "{0} + l</BOT/bd/>";
                    break;
            }

            // The * in each formula becomes a middle dot and /bd/ gains a space; the slab-length
            // formulas are left as written.
            l_bar_x_Formula = l_bar_x_Formula.Replace('*', '·').Replace("/bd/", "/ bd/");
            l_bar_y_Formula = l_bar_y_Formula.Replace('*', '·').Replace("/bd/", "/ bd/");
        }
    }
}
