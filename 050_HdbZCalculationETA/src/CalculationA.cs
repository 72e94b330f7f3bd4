/*
 * Overrides steps of CalculationEU with fixed material values (alpha_ct 1, fyk 550), a parsed
 * concrete strength and per-GeoCase geometry rules. SetConcreteValues fills fck and fcd, which
 * max_roh and the resistance formulas read. CheckIsBladeColumn sets m_dm_crit and the clipped
 * sizes a1 and b1, then builds the geometry model from them. Calculation_u0_VRd_max and
 * Calculation_CRdc read those shared fields, so their results depend on CheckIsBladeColumn having
 * run first. Each step writes its results into inherited fields rather than returning them.
 */
using System;
using HdbZ.Arrangement;
using HdbZ.Contracts;
using SOLRITO.Contracts;
using HdbZ.Contracts.Request;
using SOLRITO.Contracts.EnumDictionary;
using System.Text.RegularExpressions;
using System.Linq;
using SellaVia.Math;
using SellaVia.Measurement;
using ASFrame.Extensions;

namespace HdbZ.Calculation.ETA
{
    [Serializable]
    public class CalculationA:CalculationEU
    {
        public CalculationA():base()
        {
            alpha_ct = 1;
            fyk = 550;
        }
        /// <summary>
        /// Chains to the parameterless constructor, so alpha_ct and fyk are set before the
        /// container is stored.
        /// </summary>
        public CalculationA(IApplicationService serviceContainer) : this()
        {
            this.serviceContainer = serviceContainer;            
        }

        /// <summary>
        ///最大配筋率 
        /// </summary>
        public override double max_roh
        {
            get
            {
                // The result is a percentage rounded to two decimals and capped at 2. For example,
                // with fcd = 20 the value is 0.4*20/(550/1.15)*100 = 1.67.
                return Math.Min(Math.Round(0.4*fcd/(fyk/1.15)*100,2),2);
            }
        }

        /// <summary>
        ///混泥土设计轴心抗压强度 
        /// </summary>
        protected override void SetConcreteValues()
        {
            string pattern = @"C *(\d{2}) *\/ *(\d{2})";//正则表达式
            Match m = Regex.Match(Concrete, pattern);
            fck = Convert.ToDouble(m.Groups[1].Value);
            double k_Concrete = 1.0;
            // From fck 55 upward the divisor grows by k_Concrete. For fck = 60, 1.1 - 60/500 =
            // 0.98, so fcd = 60*0.98/m_GAMMA_C.
            if (fck>=55)
            {
                k_Concrete = 1/(1.1-fck/500);
            }
            fcd = 1.0 * fck/ (m_GAMMA_C*k_Concrete);
        }

        /// <summary>
        ///根据roh值的计算结果 大于等于最小配筋率求最小弯矩
        /// </summary>
        protected override bool RohGreaterEqualMinRoh_MinMoments()
        {
            // Always reports success once the minimum-moment values have been computed.
            GetMinRohM();
            return true;
        }

        #region 弯剪承载力计算
        /// <summary>
        ///计算vRd,ct 
        /// </summary>
        protected override void Calculation_CRdc()
        {
            //2.碎裂界面的承载力
            m_CRdc_ucrit = 0.15 / m_GAMMA_C ;
            // The coefficient is scaled down by 12*m_dm_crit/m_u0 only when m_u0 is longer than
            // 12*m_dm_crit. The next line keeps it from falling below 0.15/m_GAMMA_C.
            if (m_u0 > 12 * m_dm_crit)
            {               
                m_CRdc_ucrit *= 12 * m_dm_crit / m_u0;
                m_CRdc_ucrit = Math.Max(m_CRdc_ucrit, 0.15 / m_GAMMA_C);
            }
            // Resistance is the coefficient times m_kappa times the cube root of roh_crit*fck
            // times m_dm_crit. It is floored at m_min_vRd_ct_m_crit and then copied into
            // m_CRdc_VRdMax and r for later steps.
            m_vRd_ct_m_crit = m_CRdc_ucrit * m_kappa * Math.Pow(roh_crit * fck, 1.0/3) * m_dm_crit;
            m_vRd_ct_m_crit = Math.Max(m_vRd_ct_m_crit, m_min_vRd_ct_m_crit);
            m_CRdc_VRdMax = m_CRdc_ucrit;
            r = m_vRd_ct_m_crit;
            //3.空腔外侧承载力
            m_kappa_a = Math.Min(2,1 + Math.Sqrt(200 / d));
            m_min_vRd_ct_m_a = 0.0525 / m_GAMMA_C * Math.Pow(m_kappa_a, 1.5) * Math.Sqrt(fck) * d;
            // The coefficient is 0.0525 up to d = 600 and 0.0375 from d = 800. For example, d =
            // 700 gives 0.0525 - 0.015*100/200 = 0.045.
            if (d >= 800)
            {
                m_min_vRd_ct_m_a = 0.0375 / m_GAMMA_C * Math.Pow(m_kappa_a, 1.5) * Math.Sqrt(fck) * d;
            }
            else if (d > 600)
            {
                // For 600 < d < 800 the coefficient goes linearly from 0.0525 to 0.0375.
                m_min_vRd_ct_m_a =
                    ((0.0525 - 0.015 * (d - 600) / 200) / m_GAMMA_C) * Math.Pow(m_kappa_a, 1.5)
                    * Math.Sqrt(fck) * d;
            }
            //计算跨中区域承载力
            m_CRdc_a = 0.18 / m_GAMMA_C;
            // Uses the same form as the critical-section value, but with 0.18/m_GAMMA_C and
            // m_kappa_a, and is floored by m_min_vRd_ct_m_a.
            m_vRd_ct_m_a = m_CRdc_a * m_kappa_a * Math.Pow(roh_crit * fck, 1.0/3) * m_dm_crit;
            m_vRd_ct_m_a = Math.Max(m_vRd_ct_m_a, m_min_vRd_ct_m_a);
        }
        #endregion
        /// <summary>
        ///柱条检查   
        /// </summary>
        public override bool CheckIsBladeColumn()
        {
            // m_dm_crit is set here and read by the resistance, perimeter and arrangement code, so
            // it must be updated before they run.
            m_dm_crit = d - hA_PenetrationDepth;
            switch (GeoCase)
            {
                case 1://方柱
                    // The shorter side is capped at 2.8*m_dm_crit, and the longer one at twice the
                    // shorter side and at 5.6*m_dm_crit minus the capped shorter side. With a=800,
                    // b=300 and m_dm_crit=200: b1=300, a1=min(600, 820, 800)=600,
                    // X_b1=2200-1800=400, and a differs from a1, so the result is true.
                    if (a >= b){
                        b1 = Math.Min(Math.Min(b, 2.8*m_dm_crit), b);
                        a1 = Math.Min(Math.Min(2 * b, 5.6*m_dm_crit - b1), a);
                    }
                    else
                    {
                        a1 = Math.Min(Math.Min(a, 2.8*m_dm_crit), a);
                        b1 = Math.Min(Math.Min(2 * a, 5.6*m_dm_crit - a1), b);
                    }

                    // A negative X_b1 also marks the column, even when neither side was clipped.
                    // Sides count as clipped only when they differ by more than 0.01.
                    double X_b1 = 11*m_dm_crit - 2*(a1+b1);
                    aIsBladeColumn = Math.Abs(a - a1) > 0.01;
                    bIsBladeColumn = Math.Abs(b - b1) > 0.01;
                    IsBladeColumn = aIsBladeColumn || bIsBladeColumn || X_b1 < 0;
                    CreateGeometryModel();
                    return IsBladeColumn;
                case 2://方柱靠近边缘
                    // X_b1 is taken from the clipped b1, after which b1 is restored to b, so only
                    // side a can be flagged.
                    b1 = Math.Min(Math.Min(b, 2.8*m_dm_crit), b);
                    a1 = Math.Min(Math.Min(2 * b, 5.6*m_dm_crit - b1), a);
                    X_b1 = 11*m_dm_crit - 2*(a1+b1);
                    b1 = b;
                    aIsBladeColumn = Math.Abs(a - a1) > 0.01;
                    bIsBladeColumn = false;
                    IsBladeColumn = aIsBladeColumn || bIsBladeColumn || X_b1 < 0;
                    CreateGeometryModel();
                    return IsBladeColumn;
                case 3://方柱靠角部
                    // Mirrors case 2. a is treated as the short side, a1 is restored to a
                    // afterwards, and only b can be flagged.
                    a1 = Math.Min(Math.Min(a, 2.8*m_dm_crit), a);
                    b1 = Math.Min(Math.Min(2 * a, 5.6*m_dm_crit - a1), b);
                    X_b1 = 11*m_dm_crit - 2*(a1+b1);
                    a1 = a;
                    aIsBladeColumn = false;
                    bIsBladeColumn = Math.Abs(b - b1) > 0.01;
                    IsBladeColumn = aIsBladeColumn || bIsBladeColumn || X_b1 < 0;
                    CreateGeometryModel();
                    return IsBladeColumn;
                case 9://长方柱靠角部
                    // Clips like case 3, but then restores b1 and flags only side a.
                    a1 = Math.Min(Math.Min(a, 2.8*m_dm_crit), a);
                    b1 = Math.Min(Math.Min(2 * a, 5.6*m_dm_crit - a1), b);
                    X_b1 = 11*m_dm_crit - 2*(a1+b1);
                    b1 = b;
                    aIsBladeColumn = Math.Abs(a - a1) > 0.01;
                    bIsBladeColumn = false;
                    IsBladeColumn = aIsBladeColumn || bIsBladeColumn || X_b1 < 0;
                    CreateGeometryModel();
                    return IsBladeColumn;
                case 10://圆柱靠边缘boundary
                    // The shorter side stays whole. The longer side is capped at twice it and at
                    // 5.6*m_dm_crit minus it, but never below it, and X_b1 uses the rounded
                    // outline b1*PI + 2*(a1-b1).
                    if (a >= b)
                    {
                        b1 = b;
                        a1 = Math.Min(Math.Min(2 * b, 5.6 * m_dm_crit - b1), a);
                        if (a1 < b)
                        {
                            a1 = b;
                        }
                        X_b1 = 11 * m_dm_crit - (b1 * Math.PI + 2 * (a1 - b1));
                    }
                    else
                    {
                        a1 = a;
                        b1 = Math.Min(Math.Min(2 * a, 5.6 * m_dm_crit - a1), b);
                        if (b1 < a)
                        {
                            b1 = a;
                        }
                        X_b1 = 11 * m_dm_crit - (a1 * Math.PI + 2 * (b1 - a1));
                    }
                    aIsBladeColumn = Math.Abs(a - a1) > 0.01;
                    bIsBladeColumn = Math.Abs(b - b1) > 0.01;
                    IsBladeColumn = aIsBladeColumn || bIsBladeColumn || X_b1 < 0;
                    CreateGeometryModel();
                    return IsBladeColumn;
                default:
                    // Other GeoCase values keep the full sizes and never flag a blade column,
                    // though the geometry model is still rebuilt.
                    aIsBladeColumn = false;
                    bIsBladeColumn = false;
                    IsBladeColumn = false;
                    a1 = a;
                    b1 = b;
                    CreateGeometryModel();
                    return false;
            }
        }

        #region 穿过该开孔最长边界计算
        /// <summary>
        ///u0和VRd,max计算(初始值计算)
        /// </summary>
        protected override void Calculation_u0_VRd_max()
        {
            // Reset first, so a GeoCase with no branch leaves the perimeter at 0 and m_ASt_u0
            // unchanged. Every case except 8 subtracts m_du0, which Get_du0_holes sets.
            m_u0_VRd_max = 0.0;
            Get_du0_holes();

            switch (GeoCase)
            {
                case 1://方柱
                    m_u0_VRd_max = 2 * (a1 + b1) - m_du0;
                    m_ASt_u0 = a1 * b1;
                    break;
                case 2://方柱靠近边缘
                case 9://长方柱靠角部
                    m_u0_VRd_max = (a1 + 2 * b1) - m_du0;
                    m_ASt_u0 = a1 * b1;
                    break;
                case 3://方柱靠近角部
                    m_u0_VRd_max = (b1 + 2 * a1) - m_du0;
                    m_ASt_u0 = a1 * b1;
                    break;
                case 4://内柱(长方柱靠近边缘)
                    m_u0_VRd_max = (b1 + a1) - m_du0;
                    m_ASt_u0 = a1 * b1;
                    break;
                case 5://圆柱
                    m_u0_VRd_max = Math.PI * a - m_du0;
                    m_ASt_u0 = 0.25 * Math.PI * Math.Pow(a1, 2);
                    break;
                case 6://内柱(方柱带开孔)
                    // rColumn is the side of a square with the same area as a circle of diameter
                    // a. For a=400, sqrt(0.25*PI*160000) = 354.5, so case 6 gives 3*354.5 - m_du0.
                    double rColumn = Math.Sqrt(0.25 * Math.PI * Math.Pow(a, 2));
                    m_u0_VRd_max = rColumn + 2 * rColumn - m_du0;
                    m_ASt_u0 = Math.Pow(rColumn, 2);
                    break;
                case 7://边柱(方柱带开孔)
                    rColumn = Math.Sqrt(0.25 * Math.PI * Math.Pow(a, 2));
                    m_u0_VRd_max = rColumn + rColumn - m_du0;
                    m_ASt_u0 = Math.Pow(rColumn, 2);
                    break;
                case 8:
                    m_u0_VRd_max = 2.0 * a;
                    m_ASt_u0 = Math.Pow(a, 2) - Math.Pow(a - b, 2);
                    break;
                case 10://圆柱靠边缘boundary
                    if (a >= b)
                    {
                        // The perimeter is a half-circle pair plus straight sides, and the area is
                        // a circle plus a rectangle. For a1=600 and b1=400: u = 400*PI + 400 =
                        // 1656.6 and area = PI*200² + 200*400 = 205664.
                        m_u0_VRd_max = b1 * Math.PI + 2 * (a1 - b1) - m_du0;
                        m_ASt_u0 = Math.PI * Math.Pow(b1 / 2, 2) + (a1 - b1) * b1;
                    }
                    else
                    {
                        m_u0_VRd_max = a1 * Math.PI + 2 * (b1 - a1) - m_du0;
                        m_ASt_u0 = Math.PI * Math.Pow(a1 / 2, 2) + (b1 - a1) * a1;
                    }
                    break;
                default:
                    break;
            }
        }

        #endregion
    }}
