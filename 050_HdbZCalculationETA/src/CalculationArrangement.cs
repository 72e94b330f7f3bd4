/*
 * Chooses and validates an HDBZ arrangement for a CalculationBase. FindArrangement computes u05d
 * and the required minimum AswMin10d_req. It then either rebuilds the given Arrangement or builds
 * candidates for the allowed arrangement types and ranks them. Calculation_VRdcs accepts a
 * candidate only when VRdcs and the provided area, both derived from main-element counts on rings
 * 1 and 2 and m_dA, meet the demand. A final per-ring spacing check can reject the chosen
 * arrangement. Failures set ErrorID 40 or 50 and, unless IsDataWritingBack is set, raise a request
 * through OnRequesting.
 */
using System;
using System.Collections.Generic;
using HdbZ.Arrangement;
using System.Linq;
using HdbZ.Contracts;
using SOLRITO.Contracts;
using SOLRITO.Contracts.EnumDictionary;
using SellaVia.Math;
using SellaVia.Measurement;
using HdbZ.Contracts.Request;

namespace HdbZ.Calculation.ETA
{
    /// <summary>
    /// The helpers share state through inherited fields (Arrangement, HdbzName, m_dA, ErrorID,
    /// VRdcs), so the order in which FindArrangement calls them matters.
    /// </summary>
    [Serializable]
    public abstract class CalculationArrangement : CalculationBase
    {
        public CalculationArrangement():base() { }
        
        /// <summary>
        ///排布输出筋
        ///如果有输入筋，则根据输入筋输出
        ///如果没有输入筋，则根据数据表输出
        /// </summary>
        /// <returns></returns>
        protected override bool FindArrangement()
        {
            // The perimeter at 0.5*m_dm_crit is computed under the temporary ID "tmp", and the
            // caller's ID is restored right after.
            String backupPerimID = m_PerimeterID;
            m_PerimeterID = "tmp";
            u05d = Calculation_u(0.5*m_dm_crit);
            m_PerimeterID = backupPerimID;
            // The required area is checked against AswMin10d_prov, with a 0.0001 tolerance, in
            // Calculation_VRdcs.
            AswMin10d_req = 0.05333333333333334 * Math.Sqrt(fck) / fyk * u05d * d;
            bool result = false;
            if (IsSafeArrangement)
            {
                result = FindArrangement_With_GivenArrangement();
            }
            else
            {
                result = FindArrangement_Without_GivenArrangement();
            }

            // Runs after either search path and can overturn a successful result. Any ring that is
            // too widely spaced sets ErrorID 50 and clears Arrangement.
            var dis = CheckMaximumPermissibleDistance();
            if (dis.Count > 0)
            {
                result = false;
                ErrorID = 50;
                Arrangement = null;
                if (!IsDataWritingBack)
                {
                    var items = new KeyValuePair<string, double>[dis.Count];
                    for (int i = 0; i < dis.Count; i++)
                    {
                        // Keys count from Ring_1 by position in the list, and each value is the
                        // number of a failing ring.
                        items[i] = new KeyValuePair<string, double>(string.Format("Ring_{0}", i + 1), dis[i]);
                    }

                    var request = new ParameterRequest<OkRequest>("HDBZDistanceTooLarge", OkRequest.Ok, items);
                    OnRequesting(request);
                }
                
            }
            return result;
        }

        /// <summary>
        ///没有指定排布，查数据表找可用输出方式
        /// 
        /// </summary>
        /// <returns></returns>
        private bool FindArrangement_Without_GivenArrangement()
        {
            var arrangementTypes = new List<EHdbZArrangement>();
            List<IHDBZArrangement> list = new List<IHDBZArrangement>();
            // The four listed types are tried alone. Any other value, including None, tries every
            // enum value except None.
            switch (ArrangementType)
            {
                case EHdbZArrangement.TWTIC_Staggered:
                case EHdbZArrangement.TWTIC_NotStaggered:
                case EHdbZArrangement.TWTIC_Combined:
                case EHdbZArrangement.ExternalDistribution:
                    arrangementTypes.Add(ArrangementType);
                    break;
                default:
                    arrangementTypes.AddRange(Enum.GetValues(typeof(EHdbZArrangement)).Cast<EHdbZArrangement>().Where(n => n!=EHdbZArrangement.None));
                    break;
            }
            foreach (EHdbZArrangement item in arrangementTypes)
            {
                var arrangement = Create_Arrangement(item);
                // Null candidates and candidates without elements are dropped, so the ranking
                // below never indexes an empty Elements list.
                if (arrangement != null &&  arrangement.Elements.Count() > 0)
                {
                    list.Add(arrangement);
                }
            }
            if (list.Count > 0)
            {
                if (list.Count > 1)
                {
                    DistanceMeasurement dm = new DistanceMeasurement();
                    // Sorted ascending by element count times the first element's diameter in mm,
                    // so 20 elements of 10 mm (200) beat 12 of 20 mm (240). Ties go to the larger
                    // maximum distance on the ring numbered one below the highest ring.
                    list =
                   list.OrderBy(n => n.Elements.Count() * n.Elements[0].Element.Bar.Diameter.Value(Linear.mm))
                       .ThenByDescending(
                           n => dm.GetMaxDistance((HdbZ.Arrangement.Arrangement)n, n.Elements.Max(m => m.RingNumber) - 1))
                       .ToList();
                }
                Arrangement = list[0];               
            }
            else
            {
                Arrangement = null;
            }
            // ErrorID 40 marks that no type produced a usable arrangement.
            if (Arrangement == null || Arrangement.Elements.Count == 0)
            {
                ErrorID = 40;
                if (!IsDataWritingBack) OnRequesting(new OkSimpleRequest("MoreCombinations"));
            }
            return Arrangement != null;
        }

        #region 获取弯剪验算中使用的有效高度d
        /// <summary>
        ///设置钢筋直径 
        /// </summary>
        /// <returns>A</returns>
        private int Set_dA_From_Arrangement(IHDBZArrangement arrangement)
        {
            // Returns 0 for a null or empty arrangement. Otherwise it returns the first element's
            // diameter in mm, rounded to an int.
            if (arrangement?.Elements == null || arrangement.Elements.Count == 0)
            {
                return 0;
            }
            return MathPlus.Round<int>(arrangement.Elements[0].Element.Bar.Diameter.Value(Linear.mm));
        }
        #endregion
        
        /// <summary>
        ///用给定的钢筋排布首先生成几何模型 
        /// </summary>
        /// <returns></returns>
        private bool FindArrangement_With_GivenArrangement()
        {
            // Needs a non-null Arrangement with at least one element, because Max on an empty
            // Elements list throws.
            ArrangementModel arrangMod = new ArrangementModel(ServiceContainer);
            arrangMod.GeometryModel = PerimeterModel;
            arrangMod.RingCount = Arrangement.Elements.Max(n => n.RingNumber);
            arrangMod.ArrangementType = ArrangementType;
            arrangMod.Arrangement = Arrangement;
            arrangMod.SlabType = SlabType;
            arrangMod.lx = lx;
            arrangMod.ly = ly;

            // m_dA must be set before Calculation_VRdcs, because the steel term there squares it.
            m_dA = Set_dA_From_Arrangement(Arrangement);

            var arrangFactory = HDBZArrangementStrategyFactory.GetHDBZArrangementWithGivenArrangementStrategy();
            Arrangement = arrangFactory.GetArrangement(arrangMod);
            // On failure the name, arrangement and diameter are cleared, with m_dA set to -1, so
            // no stale result remains.
            if (!Calculation_VRdcs(Arrangement))
            {
                HdbzName = string.Empty;
                Arrangement = null;
                m_dA = -1;
            }

            if (Arrangement == null)
            {
                ErrorID = 40;
                if (!IsDataWritingBack) OnRequesting(new OkSimpleRequest("MoreCombinations"));
            }
            return Arrangement != null;
        }

        /// <summary>
        ///在不限制钢筋位置的情况下迭代直径求出排布直到safe
        /// </summary>
        /// <returns></returns>
        private IHDBZArrangement Create_Arrangement(EHdbZArrangement arrangementType)
        {            
            IHDBZArrangement arrangement = null;
            ArrangementModel arrangMod = new ArrangementModel(ServiceContainer);
            arrangMod.GeometryModel = PerimeterModel;
            // Ring count is the rounded value of (m_erf_ls - 0.3d)/(0.5d), plus one. For d=250 and
            // m_erf_ls=575: (575-75)/125 = 4, giving 5 rings.
            arrangMod.RingCount = MathPlus.Round<int>((m_erf_ls - 0.3 * d) / (0.5 * d))+1;
            arrangMod.ArrangementType = arrangementType;
            arrangMod.SlabType = SlabType;
            arrangMod.lx = lx;
            arrangMod.ly = ly;
            //搜索不同间距
            for (int i = 0; i < 3; i++)
            {
                switch (i)
                {
                    case 1:
                        arrangMod.TangentialDistanceFactor_Ring1 = 0.5;
                        arrangMod.TangentialDistanceFactor_Ring2 = 1.0;
                        arrangMod.TangentialDistanceFactor_Ring3 = 1.5;
                        arrangMod.TangentialDistanceFactor_Ring4n = 1.75;
                        break;
                    case 2:
                        arrangMod.TangentialDistanceFactor_Ring1 = 0.375;
                        arrangMod.TangentialDistanceFactor_Ring2 = 0.75;
                        arrangMod.TangentialDistanceFactor_Ring3 = 1.25;
                        arrangMod.TangentialDistanceFactor_Ring4n = 1.5;
                        break;
                    default:
                        break;
                }
                for (int j = 0; j < m_allowable_dA.Count; j++)
                {
                    SetHdbzName(m_allowable_dA[j]);
                    arrangMod.HDBZName = HdbzName;
                    var arrangFactory = HDBZArrangementStrategyFactory.GetHDBZArrangementStrategy();
                    arrangement = arrangFactory.GetArrangement(arrangMod);
                    if (Calculation_VRdcs(arrangement)) break;
                    // A failed candidate resets the shared name, the candidate and m_dA before the
                    // next diameter is tried.
                    HdbzName = String.Empty;
                    arrangement = null;
                    m_dA = -1;
                }
                if (arrangement != null) break;
            }
            return arrangement;
        }

        /// <summary>
        ///承载力计算 VRdcs 
        /// </summary>
        /// <param name="arrangement"></param>
        /// <returns></returns>
        private bool Calculation_VRdcs(IHDBZArrangement arrangement)
        {
            if (arrangement != null && arrangement.Elements.Count > 0)
            {
                // Only main elements on rings 1 and 2 count toward the steel term.
                n1 = arrangement.Elements.Where(n => n.RingNumber == 1 && n.Element.ElementType == EElementType.MainElement).Count();
                n2 = arrangement.Elements.Where(n => n.RingNumber == 2 && n.Element.ElementType == EElementType.MainElement).Count();
                //f=500 Mpa
                double fyd_zkr = 500 / m_GAMMA_S;
                // The factor is read from MathPlus.Interpolation between (1000, 0.9) and (1600,
                // 0.574) at m_dm_crit, then clamped to the range 0.574 to 0.9.
                VRdcs_PreFactorVRdc = Math.Max(Math.Min(0.9, MathPlus.Interpolation(1000, 0.9, 1600, 0.574, m_dm_crit)),
                    0.574);
                // With n1=8, n2=8 and m_dA=10, the steel term is (25.6+12.8)*100 = 3840, which is
                // also AswMin10d_prov.
                VRdcs = VRdcs_PreFactorVRdc * VRdc_HDBZ + (3.2 *n1 + 1.6* n2) * Math.Pow(m_dA, 2) * fyd_zkr;
                AswMin10d_prov = (3.2 * n1 + 1.6 * n2) * Math.Pow(m_dA, 2);
                // VRdcs_total is stored for the slab types here. The acceptance test below
                // compares only VRdcs.
                switch (SlabType)
                {
                    case SOLRITO.Contracts.EnumDictionary.SlabTyp.BottomPlate:
                        if (!IsSoilPressureIterative)
                        {
                            VRdcs_total = VRdcs + m_SIGMA_0_RedFactor * m_Acrit * m_SIGMA_0 * BetaFactor;
                        }
                        else
                        {
                            VRdcs_total = VRdcs + m_Acrit * m_SIGMA_0 * BetaFactor;
                        }
                        break;
                    case SlabTyp.SingleFoundation:
                        if (m_IsSigma0Auto)
                        {
                            // With an automatic sigma, VRdcs is scaled up by the share of
                            // m_lx*m_ly outside m_Acrit. If m_Acrit is a quarter of that area, the
                            // result is VRdcs/0.75.
                            VRdcs_total = VRdcs / (1 - (m_Acrit / (m_lx * m_ly)));
                        }
                        else
                        {
                            VRdcs_total = VRdcs + m_Acrit * m_SIGMA_0 * BetaFactor;
                        }
                        break;
                    default:
                        break;
                }
                // Both the resistance and the provided area must meet their targets, each within
                // 0.0001.
                if (m_VEd_BetaFak_VRdcs <= VRdcs+0.0001 && AswMin10d_prov >= AswMin10d_req-0.0001)
                {
                    return true;
                }
                // A failed check clears the shared Arrangement field as well as the name and
                // diameter. A null or empty input returns false without touching state.
                HdbzName = String.Empty;
                Arrangement = null;
                m_dA = -1;
            }
            return false;
        }

        #region 计算抗冲切承载力
        /// <summary>
        ///hdbz隔离抗冲切承载力 
        /// </summary>
        public void Calculation_Arrangement(IHDBZArrangement arrangement)
        {
            // Public entry for a given arrangement. Get_vorhua runs only if the arrangement
            // passes, and the per-ring spacing check is not run here.
            Arrangement = arrangement;
            if (FindArrangement_With_GivenArrangement())
            {
                Get_vorhua();
            }
        }
        #endregion

        /// <summary>
        /// 最大允许距离比较
        /// </summary>
        /// <returns></returns>
        private List<int> CheckMaximumPermissibleDistance()
        {
            // Returns the numbers of the rings whose largest spacing exceeds its limit: 0.75,
            // 1.25, 1.75 and then 2 times m_dm_crit. For m_dm_crit=200, the limits are 150, 250,
            // 350 and 400.
            List<int> result = new List<int>();
            if (Arrangement != null)
            {
                var arrangement = Arrangement;
                if (arrangement == null)
                {
                    return result;
                }
                DistanceMeasurement dis = new DistanceMeasurement();
                int ringcount = arrangement.Elements.Max(n => n.RingNumber);
                for (int item = 1; item <= ringcount; item++)
                {
                    // This local d is the measured spacing, not the inherited field d.
                    double d = dis.GetMaxDistance((HdbZ.Arrangement.Arrangement)arrangement, item);
                    switch (item)
                    {
                        case 1:
                            if (d > 0.75 * m_dm_crit)
                            {
                                result.Add(item);
                            }

                            break;
                        case 2:
                            if (d > 1.25 * m_dm_crit)
                            {
                                result.Add(item);
                            }

                            break;
                        case 3:
                            if (d > 1.75 * m_dm_crit)
                            {
                                result.Add(item);
                            }
                            break;
                        default:
                            if (d > 2 * m_dm_crit)
                            {
                                result.Add(item);
                            }
                            break;
                    }
                }
            }

            return result;
        }
    }}
