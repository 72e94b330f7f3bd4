/*
 * Runs an abstract shear design check along perimeters around a column area in slabs, single
 * foundations and bottom plates. Start runs Init and then, only if Init succeeds, the subclass's
 * Calculation. Init resets results, builds the reduced dimensions and geometry model, checks ratio
 * and soil-pressure limits, and measures u0 and ucrit. IsOk ends as ErrorID == 0.
 * Calculation_CRdc, Calculation_VRdc and Calculation_VRd_max depend on that order, because each
 * reads m_ fields the one before writes. Perimeters come from the perimeter service by ID string,
 * and user questions go out through Requesting, which IsDataWritingBack mostly silences.
 */
namespace HdbZ.Calculation.ETA
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Linq;
    using ASFrame.Extensions;
    using SOLRITO.Contracts;
    using EnumDictionary = SOLRITO.Contracts.EnumDictionary;
    using SOLRITO.Perimeter.Contracs;
    using SOLRITO.Project;
    using HdbZ.Arrangement;
    using HdbZ.Calculation.Contracts;
    using SellaVia.Common;
    using SellaVia.Math;
    using SellaVia.Measurement;
    using HdbZ.Contracts;
    using HdbZ.Contracts.Request;

    /// <summary>
    /// Serializable, but the service container and the cached services are NonSerialized. A
    /// deserialized instance therefore has no services until ServiceContainer is set again, and
    /// until then PerimeterService and PerimeterCalculation return null. Results live in protected
    /// m_ fields that one step writes and later steps read. A step called out of order reads values
    /// from the previous run or the field defaults.
    /// </summary>
    [Serializable]
    public abstract class CalculationBase : IRequesting, IDesignCodeCalculation, ICalculationStrategy, IServiceProvider, IRefresh, INotifyPropertyChanged, IModelForCalculationOfPerimeter
    {
        /// <summary>
        /// Limit shared by three rules. A d or m_dm_crit of 800 or more drops the minimum
        /// resistance factor to its floor. An h above it makes SetHdbzName mark special
        /// construction. IsMaxSlabHeightOK passes it in its request.
        /// </summary>
        private const double maxSlabHeight = 800.0;

        protected double alpha_ct = 0.85;
        /// <summary>
        /// Set through the internal ServiceContainer setter. Every service getter here reads it,
        /// and PlusService, CurrentDesignCode and GetLoadIncrease read it without a null check.
        /// </summary>
        [NonSerialized]
        protected IApplicationService serviceContainer;
        /// <summary>
        /// Divisor for the concrete terms: the CRdc constants, the minimum resistances and fcd in
        /// SetConcreteValues. With 1.5, 0.18 / m_GAMMA_C is 0.12 and 0.15 / m_GAMMA_C is 0.1.
        /// </summary>
        protected double m_GAMMA_C = 1.5;
        /// <summary>
        /// Divides fyk into m_fyd in Init.
        /// </summary>
        protected double m_GAMMA_S = 1.15;
        /// <summary>
        /// Cache for the perimeter service, filled on first use by the PerimeterService getter.
        /// </summary>
        [NonSerialized]
        private IPerimeterService perimeterService;
        /// <summary>
        /// Cache for PlusService, filled on first use.
        /// </summary>
        [NonSerialized]
        private IPlusService plusService;
        /// <summary>
        /// Multiplied by d in two places. m_maxls keeps m_DistanceFactor_ua·d between ls and the
        /// foundation edge. The bar lengths add it once on each loaded side.
        /// </summary>
        protected double m_DistanceFactor_ua = 1.5;
        /// <summary>
        /// Default true, so sigma0 is derived from the foundation area instead of being taken from
        /// SIGMA_0.
        /// </summary>
        protected bool m_IsSigma0Auto = true;
        /// <summary>
        /// d minus hA_PenetrationDepth, set at the top of CheckIsBladeColumn. kappa, the minimum
        /// resistances and the critical perimeter distances all use it.
        /// </summary>
        protected double m_dm_crit;
        /// <summary>
        /// Working load. It starts equal to the VEd input and Calculation_VRdc deducts soil
        /// pressure from it. Every call deducts again, so it must be restored before a repeat,
        /// either through the VEd setter (as in Calculation_RohVRdmax) or by the save and restore
        /// in Get_erfls.
        /// </summary>
        protected double m_VEd;
        protected double m_VEd_out;
        /// <summary>
        /// Unreduced copy of the last value assigned to VEd. The checks that must ignore soil
        /// deductions read it, such as IsVEdGreaterVRdmax, SwitchToHDB and the sigma0 limits.
        /// </summary>
        protected double m_VEdInput;
        /// <summary>
        /// The deducted m_VEd times BetaFactor, set at the end of Calculation_VRdc.
        /// </summary>
        protected double m_VEd_BetaFak;
        /// <summary>
        /// Load per length on the critical perimeter: m_VEd_BetaFak / m_ucrit.
        /// </summary>
        protected double m_vEdcrit_m;
        /// <summary>
        /// Foundation plan lengths. lx·ly is the area that divides VEd in the sigma0 limits and in
        /// auto mode; the defaults give 6000 × 4000 = 24,000,000.
        /// </summary>
        protected double m_lx = 6000.0;
        protected double m_ly = 4000.0;
        protected string m_Concrete;
        protected double m_SIGMA_0;
        /// <summary>
        /// When false, RohGreaterEqualMinRoh_NA9_3_1_1 passes without comparing.
        /// </summary>
        protected bool m_RohGreaterEqualMinRohIsError = true;
        /// <summary>
        /// Ratios from GetMinRohM, scaled by 100 like roh. m_min_roh_M is the geometric mean of the
        /// x and y values.
        /// </summary>
        protected double m_min_roh_M;
        protected double m_min_roh_Mx;
        protected double m_min_roh_My;
        /// <summary>
        /// Init sets -1 for other slab types. For single foundations it is the smaller half clear
        /// distance from column to foundation edge: lx 6000 and a 400 give 2800, ly 4000 and b 400
        /// give 1800, so 1800.
        /// </summary>
        protected double m_ax;
        protected double m_VEd_AA;
        protected double m_VRdc_AA;
        protected double m_VEd_AA_DIV_VRdc_AA;
        /// <summary>
        /// Distance ls of the critical section. Calculation_VRdc zeroes it and m_Acrit first, and
        /// the default slab types leave both at 0.
        /// </summary>
        protected double m_ls_Acrit;
        protected double m_Acrit;
        protected double m_zcf;
        protected double m_zdf;
        /// <summary>
        /// Largest allowed erf_ls for single foundations: m_ax − 1.5·d, for example 1800 − 375 =
        /// 1425 with d 250. An erf_ls beyond it stops the search and drops the ua perimeter.
        /// </summary>
        protected double m_maxls;
        /// <summary>
        /// Share of the soil pressure inside Acrit that is deducted: 1.0 after Init, and 0.5 for a
        /// bottom plate without iterative soil pressure.
        /// </summary>
        protected double m_SIGMA_0_RedFactor;
        protected double m_ua_HDB;
        /// <summary>
        /// Distance of the outer section, (0.3 + 0.5·n)·d for a ring count of n + 1. Stays 0 until
        /// Get_erfls or the given arrangement sets it.
        /// </summary>
        protected double m_erf_ls;
        protected double m_A0;
        /// <summary>
        /// Net perimeter length at m_ls_Acrit. Get_VRdc_acrit copies it into m_ucrit.
        /// </summary>
        protected double m_ucrit_ls_Acrit;
        /// <summary>
        /// Resistance at the critical section from the ls search. Calculation_VRdc later floors it
        /// at the minimum per length times ucrit.
        /// </summary>
        protected double m_VRdc_1_1;
        protected double m_vRdc_HDBZ_m2;
        protected double m_VEd_BetaFak_VRdcs;
        /// <summary>
        /// Minimum resistance per length, derived in Init. Get_VRdc_acrit multiplies it in place by
        /// 2·m_dm_crit/m_ls_Acrit, so it has to be reset before that path runs again, as the lambda
        /// in Calculation_RohVRdmax does.
        /// </summary>
        protected double m_min_vRd_ct_m_crit;
        protected double m_Acrit_VRd_sy;
        /// <summary>
        /// Factor on the base resistance in VRdmax. Calculation_VRd_max writes it and
        /// IsVEdGreaterVRdmax reuses it, so that method needs it set first.
        /// </summary>
        protected double m_VRdMaxPreFactor;
        /// <summary>
        /// Copy of m_vRd_ct_m_crit taken in Calculation_CRdc before the ETAD override for edge
        /// cases. Slab VRdmax therefore keeps the pre-override value.
        /// </summary>
        protected double r;
        protected double m_vRd_max_m;
        /// <summary>
        /// Resistance at the column-face perimeter from Calculation_VRd_max_u0. m_u0_VRd_max is the
        /// length of that perimeter and m_ASt_u0 the area inside it.
        /// </summary>
        protected double m_VRd_max_u0;
        protected double m_u0_VRd_max;
        protected double m_ASt_u0;
        protected double m_min_vRd_ct_m_a;
        protected double m_min_vRdc_Factor;
        protected double m_min_vRdc_m_crit;
        protected double m_min_vRdc_m_a;
        /// <summary>
        /// Factor in the minimum resistance: 0.0525 up to an m_dm_crit of 600, falling by 0.015 per
        /// 200 to 0.0375 from 800 on. An m_dm_crit of 700 gives 0.0525 − 0.0075 = 0.045.
        /// Calculation_RohVRdmax rebuilds the minimum from it.
        /// </summary>
        protected double m_min_vRd_ct_Factor;
        protected double m_vRdc_m_crit;
        protected double m_kappa_crit;
        /// <summary>
        /// Same cap as m_kappa but taken on d: min(2, 1 + √(200/d)). A d of 300 gives 1.816.
        /// </summary>
        protected double m_kappa_a;
        /// <summary>
        /// min(1 + √(200/m_dm_crit), 2), so any m_dm_crit of 200 or less gives 2.
        /// </summary>
        protected double m_kappa;
        /// <summary>
        /// CRdc for the critical perimeter, the copy kept before the ETAD override for the VRdmax
        /// check, and the value used outside the shear zone.
        /// </summary>
        protected double m_CRdc_ucrit;
        protected double m_CRdc_VRdMax;
        protected double m_CRdc_a;
        /// <summary>
        /// Column-face perimeter from Calculation_u0, net of m_du0, the length that openings cut
        /// from it.
        /// </summary>
        protected double m_u0;
        protected double m_du0;
        /// <summary>
        /// Net length of the critical perimeter. m_dui holds gross minus net from the last
        /// Calculation_u call.
        /// </summary>
        protected double m_ucrit;
        protected double m_dui;
        protected double m_dua;
        /// <summary>
        /// Ratio found by Calculation_RohVRdmax that would satisfy VRdmax, or -1 when even max_roh
        /// does not.
        /// </summary>
        protected double m_erf_roh;
        /// <summary>
        /// Net length of the outer perimeter, measured with DistanceToUout at 1.5·d.
        /// </summary>
        protected double m_ua;
        /// <summary>
        /// Set equal to BetaFactor in Calculation_VRdc_a.
        /// </summary>
        protected double m_BETA_red;
        /// <summary>
        /// Resistance along the outer perimeter: m_vRd_ct_m_a · m_ua.
        /// </summary>
        protected double m_VRdc_a;
        /// <summary>
        /// Area inside the outer net polygon, measured with DistanceToUout at 1.3·d. It feeds the
        /// soil deduction on m_VEd_out.
        /// </summary>
        protected double m_Acrit_lsw;
        /// <summary>
        /// Cleared when a single foundation's erf_ls passes m_maxls. Get_vorhua then removes the ua
        /// perimeter.
        /// </summary>
        protected bool m_IsUaRequired;
        /// <summary>
        /// Default slab types measure ucrit at m_ucrit_fac · m_dm_crit in Calculation_VRdc, for
        /// example 300 for an m_dm_crit of 200.
        /// </summary>
        protected double m_ucrit_fac = 1.5;
        protected double m_vRd_ct_m;
        protected double m_vRd_ct_m_crit;
        protected double m_vRd_ct_m_a;
        /// <summary>
        /// ID of the perimeter that Calculation_u and Get_du0_holes overwrite. Scratch steps switch
        /// it to "tmp" or "ua" and restore it afterwards, so the ucrit entry keeps its own
        /// geometry.
        /// </summary>
        protected string m_PerimeterID = "ucrit";
        /// <summary>
        /// Copied into InnerPerimeterType by Calculation_VRdc.
        /// </summary>
        protected EnumDictionary.PerimeterType m_TempPerimeterType;
        /// <summary>
        /// Candidates for m_dA. Init clears the list, SetHdbzName() appends to it, and the first
        /// entry is taken.
        /// </summary>
        protected List<int> m_allowable_dA = new List<int>();
        /// <summary>
        /// fyk / m_GAMMA_S, set in Init.
        /// </summary>
        protected double m_fyd;
        protected bool m_Is_As_necessary;
        /// <summary>
        /// Current element arrangement. Init drops it unless IsSafeArrangement is set, and
        /// Calculation_erfls either builds a new one or reuses it.
        /// </summary>
        protected IHDBZArrangement m_Arrangement;

        /// <summary>
        /// Name built by SetHdbzName(int) and handed to the arrangement model.
        /// </summary>
        protected string HdbzName;
        protected int m_dA;

        /// <summary>
        /// 1 + BetaDyn/100 and the two dynamic ratios from Calculation_Dynamic, which the dynamic
        /// checks compare.
        /// </summary>
        protected double m_Beta_dynFak;
        protected double m_VEddynMax_Vrdct;
        protected double m_LimitDynSigmaMin_fcdflat;

        /// <summary>
        /// Subclass body. Start calls it only when Init returns true.
        /// </summary>
        protected abstract void Calculation();

        /// <summary>
        /// Subclass search for an arrangement. A true result makes Calculation_Arrangement measure
        /// ua through Get_vorhua.
        /// </summary>
        protected abstract bool FindArrangement();

        /// <summary>
        /// Carries every user question. The code reads the request's Answer right after raising it,
        /// so a handler must fill it in before returning.
        /// </summary>
        public event IRequesting.RequestingEventHandler Requesting;

        public event PropertyChangedEventHandler PropertyChanged;

        #region Proporties

        /// <summary>
        /// Creates the concrete Status that the IsOk setter casts back to.
        /// </summary>
        public CalculationBase()
        {
            Status = new Status();
        }

        /// <summary>
        /// Chooses the request raised when VEd exceeds VRdmax: the switch question when true, the
        /// plain error note otherwise.
        /// </summary>
        public bool IsItPossibleToSwitchToSteelShearHead { get; set; }

        /// <summary>
        /// Recomputed by SetHdbzName(). IsMaxSlabHeightOK warns when it is set and
        /// IsPlusVersionActive is not.
        /// </summary>
        public bool IsSpecialConstruction { get; set; }

        public bool IsPlusVersionActive { get; set; }

        /// <summary>
        /// A value of None reaches the arrangement strategy as Smooth_borderline_section.
        /// </summary>
        public EHdbZArrangement ArrangementType { get; set; } = EHdbZArrangement.Auto;

        public IHDBZArrangement Arrangement
        {
            get
            {
                return this.m_Arrangement;
            }

            set
            {
                this.m_Arrangement = value;
            }
        }

        /// <summary>
        /// When true, Init keeps Arrangement, and Calculation_erfls derives erf_ls from its outer
        /// ring instead of searching.
        /// </summary>
        public bool IsSafeArrangement { get; set; }

        /// <summary>
        /// Source of all services. The setter is internal.
        /// </summary>
        public IApplicationService ServiceContainer
        {
            get
            {
                return this.serviceContainer;
            }

            internal set
            {
                this.serviceContainer = value;
            }
        }

        public IStatus Status { get; private set; }

        /// <summary>
        /// Silent mode. No requests are raised, and checks that would ask either fail with an
        /// ErrorID or pass.
        /// </summary>
        public bool IsDataWritingBack { get; set; }

        /// <summary>
        /// Set when the user accepts a new reinforcement ratio, so that the caller can rerun. Start
        /// clears it.
        /// </summary>
        public bool IsRepeated { get; protected set; }

        /// <summary>
        /// Set by SwitchToHDB on a Yes answer and cleared by Init.
        /// </summary>
        public bool IsSwitchToHDB { get; protected set; }

        /// <summary>
        /// Fetched lazily; null while no container is set.
        /// </summary>
        protected IPerimeterService PerimeterService
        {
            get
            {
                if (this.perimeterService == null && this.serviceContainer != null)
                {
                    this.perimeterService = this.serviceContainer.GetService<IPerimeterService>();
                }

                return this.perimeterService;
            }
        }

        /// <summary>
        /// Null when PerimeterService is null. Reading PerimeterService first is what fills the
        /// field returned here.
        /// </summary>
        protected IPerimeterCalculation PerimeterCalculation
        {
            get
            {
                if (PerimeterService != null)
                {
                    return this.perimeterService.PerimeterCalculation;
                }

                return null;
            }
        }

        /// <summary>
        /// Fetched lazily; assumes serviceContainer is already set.
        /// </summary>
        protected IPlusService PlusService
        {
            get
            {
                if (this.plusService == null)
                {
                    this.plusService = this.serviceContainer.GetService<IPlusService>();
                }

                return this.plusService;
            }
        }

        /// <summary>
        /// Fetched again on every access. Null when the service's code is not a DesignCode.
        /// </summary>
        protected DesignCode CurrentDesignCode
        {
            get
            {
                return this.serviceContainer.GetService<SOLRITO.Contracts.IDesignCodeService>().Code as DesignCode;
            }
        }

        /// <summary>
        /// Edge flags. They set the Direction of each edge model in CreateGeometryModel and pick
        /// which slab corner GetPolygonArea adds for cases 4 and 7.
        /// </summary>
        public bool IsEdgeDown { get; set; }

        public bool IsEdgeLeft { get; set; }

        public bool IsEdgeRight { get; set; }

        public bool IsEdgeUp { get; set; }

        /// <summary>
        /// Set by Init from GeoCase, then replaced by Calculation_VRdc with m_TempPerimeterType.
        /// </summary>
        public EnumDictionary.PerimeterType InnerPerimeterType { get; private set; }

        public EnumDictionary.PerimeterType OuterPerimeterType { get; private set; }

        /// <summary>
        /// Set by GetAcrit: PerimeterType, or Full when the full-ring area was smaller.
        /// </summary>
        public EnumDictionary.PerimeterType InnerPerimeterType_Acrit { get; private set; }

        public EnumDictionary.PerimeterType PerimeterType { get; private set; }

        /// <summary>
        /// 0 means success, and Start sets IsOk from this test. Codes set here: 10 when VEd exceeds
        /// VRdmax, 100 from the minimum ratio checks, 200 from the shape check, 1100 when max_roh
        /// is exceeded, 1400 from the foundation ls check, and 1410 and 1411 from the sigma0
        /// limits.
        /// </summary>
        public int ErrorID { get; protected set; }

        /// <summary>
        /// The setter only works because the constructor assigns a Status instance.
        /// </summary>
        public bool IsOk
        {
            get
            {
                return Status.OK;
            }

            set
            {
                ((Status)Status).setOK = value;
            }
        }

        /// <summary>
        /// fck and fcd come from SetConcreteValues when Concrete is set; fctk_005 comes from Init.
        /// </summary>
        public double fck { get; protected set; }

        public double fctk_005 { get; protected set; }

        public double fcd { get; protected set; }

        public double fyk { get; set; }

        public bool HasOpenings { get; set; }

        /// <summary>
        /// Must be non-null, because CreateGeometryModel and Get_du0_holes read Count without a
        /// check.
        /// </summary>
        public OpeningList Openings { get; set; }

        /// <summary>
        /// The setter parses fck and fcd at once, using DesignCode as it stands at that moment.
        /// DesignCode therefore has to be set first for fcd to match it.
        /// </summary>
        public string Concrete
        {
            get
            {
                return m_Concrete;
            }

            set
            {
                m_Concrete = value;
                SetConcreteValues();
            }
        }

        public EnumDictionary.SlabTyp SlabType { get; set; }

        public double d { get; set; }

        /// <summary>
        /// Valid only after CheckIsBladeColumn has run for the current d and hA_PenetrationDepth.
        /// </summary>
        public double d_crit
        {
            get { return m_dm_crit; }
        }

        public double a { get; set; }

        public double b { get; set; }

        public double c { get; set; }

        public double c_AngleDEG { get; set; }

        public double e { get; set; }

        public double e_AngleDEG { get; set; }

        public double h { get; set; }

        /// <summary>
        /// Subtracted from d to give m_dm_crit.
        /// </summary>
        public double hA_PenetrationDepth { get; set; }

        public double co { get; set; }

        public double cu { get; set; }

        public EPositionOfEdge PositionOfEdge { get; set; }

        /// <summary>
        /// Compared with "ETAD" and "ETA". max_roh calls Equals on it, so it must not be null.
        /// </summary>
        public string DesignCode { get; set; }

        /// <summary>
        /// Geometry switch key. Cases 1–4 build a RectangleModel, 5–7 a CircleModel, 8
        /// InternalCornerModel, 9 WallendModel and 10 OvalModel. Init treats 2, 3, 6 as free sides,
        /// 4, 7 as free corners and 9 as a wall. Case 11 appears in the area formulas.
        /// </summary>
        public int GeoCase { get; set; }

        /// <summary>
        /// Load increase in percent: BetaFactor = 1 + Beta/100, so 15 gives 1.15.
        /// </summary>
        public double Beta { get; set; }

        /// <summary>
        /// Percent for dynamic loads, turned into m_Beta_dynFak by Calculation_Dynamic.
        /// </summary>
        public double BetaDyn { get; set; }

        public double BetaFactor
        {
            get { return 1.0 + Beta / 100.0; }
        }

        public double BetaFactor_dyn
        {
            get { return m_Beta_dynFak; }
        }

        /// <summary>
        /// For bottom plates. True runs the ls search for Acrit. False fixes ls at m_dm_crit and
        /// deducts half the soil pressure.
        /// </summary>
        public bool IsSoilPressureIterative { get; set; }

        /// <summary>
        /// For bottom plates, decides whether the soil deduction on m_VEd_out is left undivided or
        /// divided by m_BETA_red.
        /// </summary>
        public bool UseBottomPlateWithBETA_red { get; set; }

        /// <summary>
        /// Lowers the VRdmax factor and the SwitchToHDB factor to 1.4.
        /// IsShearReinforcementNecessary returns it when no other check calls for elements.
        /// </summary>
        public bool DIN4149 { get; set; }

        /// <summary>
        /// Ratio as entered. Init checks it and then caps it at max_roh.
        /// </summary>
        public double roh { get; set; }

        /// <summary>
        /// Input form of the ratio. Its runtime type decides the request ID and which options are
        /// offered.
        /// </summary>
        public IRho RhoProvider { get; set; }

        /// <summary>
        /// Ratio used in the resistances. Init copies it from roh and caps it at max_roh, and
        /// Calculation_RohVRdmax varies it temporarily.
        /// </summary>
        protected double roh_crit { get; set; }

        /// <summary>
        /// 0 picks m_dA from h; any other value becomes m_dA directly.
        /// </summary>
        public int AnchorSpecification { get; set; }

        /// <summary>
        /// Loaded area, read only for m_A0. A b of 0.01 or less means a circle of diameter a. Case
        /// 8 with a 400 and b 300 gives 2·400·300 − 300² = 150,000.
        /// </summary>
        protected double ColumneSurface
        {
            get
            {
                if (b > 0.01)
                {
                    switch (GeoCase)
                    {
                        case 8:
                            if (a >= b)
                            {
                                return 2.0 * a * b - b * b;
                            }

                            return a * a;
                        case 10:
                            if (a >= b)
                            {
                                return Math.PI / 4.0 * b * b + b * (a - b);
                            }

                            return Math.PI / 4.0 * a * a + a * (b - a);
                        case 11:
                            return Math.PI / 4.0 * b * b / 2.0 + b * (a - b / 2.0);
                        default:
                            return a * b;
                    }
                }

                return Math.PI / 4.0 * Math.Pow(a, 2.0);
            }
        }

        /// <summary>
        /// CRdc·kappa·(roh_crit·fck)^(1/3). Soil slabs scale it by 2·m_dm_crit/m_ls_Acrit, which
        /// doubles it when ls equals m_dm_crit.
        /// </summary>
        public double vRdc1_m2
        {
            get
            {
                double vRdc1 = m_CRdc_ucrit * m_kappa * Math.Pow(roh_crit * fck, 1.0 / 3.0);
                if (SlabType == EnumDictionary.SlabTyp.BottomPlate || SlabType == EnumDictionary.SlabTyp.SingleFoundation)
                {
                    vRdc1 *= 2.0 * m_dm_crit / m_ls_Acrit;
                }

                return vRdc1;
            }
        }

        /// <summary>
        /// Minimum per area: m_min_vRd_ct_m_crit / m_dm_crit, doubled for a non-iterative bottom
        /// plate. After Get_VRdc_acrit the source value already includes the 2·d/ls scaling.
        /// </summary>
        public double vmin_m2
        {
            get
            {
                if (SlabType == EnumDictionary.SlabTyp.BottomPlate)
                {
                    if (IsSoilPressureIterative)
                    {
                        return m_min_vRd_ct_m_crit / m_dm_crit;
                    }

                    return m_min_vRd_ct_m_crit / m_dm_crit * 2.0;
                }

                return m_min_vRd_ct_m_crit / m_dm_crit;
            }
        }

        /// <summary>
        /// Turns the minimum back into a force: vmin_m2 · m_ucrit · m_dm_crit.
        /// </summary>
        public double Vmin
        {
            get
            {
                return vmin_m2 * m_ucrit * m_dm_crit;
            }
        }

        public double VRdc
        {
            get;
            protected set;
        }
        
        public double VRdc_HDBZ
        {
            get;
            protected set;
        }

        public double VRdmax
        {
            get;
            protected set;
        }

        public double ColumnArea { get; set; }

        public double u05d { get; set; }

        public double AswMin10d_req { get; set; }

        public double AswMin10d_prov { get; set; }

        public bool CalculationMinimumBarlengthsAccordingBooklet600 { get; set; }

        public double SIGMA_0
        {
            get
            {
                return m_SIGMA_0;
            }

            set
            {
                m_SIGMA_0 = value;
            }
        }

        public bool IsSigma0Auto
        {
            get
            {
                return m_IsSigma0Auto;
            }

            set
            {
                m_IsSigma0Auto = value;
            }
        }

        public double lx
        {
            get
            {
                return m_lx;
            }

            set
            {
                m_lx = value;
            }
        }

        public double ly
        {
            get
            {
                return m_ly;
            }

            set
            {
                m_ly = value;
            }
        }

        /// <summary>
        /// Writing VEd resets both the working value and the input copy.
        /// </summary>
        public double VEd
        {
            get
            {
                return this.m_VEd;
            }

            set
            {
                this.m_VEd = value;
                this.m_VEdInput = value;
            }
        }

        public double VEdInput
        {
            get
            {
                return this.m_VEdInput;
            }
        }

        public double p { get; set; }

        /// <summary>
        /// For ETAD: min(round(0.5·fcd/(fyk/1.15)·100, 2), 2.0). fcd 17 and fyk 500 give
        /// 0.5·17/434.78·100 = 1.955, rounded to 1.96. Other codes use 2.0.
        /// </summary>
        public virtual double max_roh
        {
            get
            {
                if (DesignCode.Equals("ETAD"))
                {
                    return Math.Min(Math.Round(0.5 * fcd / (fyk / 1.15) * 100.0, 2), 2.0);
                }

                return 2.0;
            }
        }

        public double VRdcs
        {
            get;
            protected set;
        }

        /// <summary>
        /// For d &gt; 0, d cancels and this is max(0.26·zykk/fyk·1000, 1.3)/10. fck 30 gives zykk
        /// 2.9 and 0.26·2.9/500·1000 = 1.508, so 0.1508, which MathPlus.RoundUp takes to two
        /// places.
        /// </summary>
        virtual public double MinRoh_NA9_3_1_1
        {
            get
            {
                double zykk = Math.Round(0.3 * Math.Pow(fck, 2.0 / 3.0), 1);
                return (MathPlus.RoundUp(Math.Max(0.26 * zykk / fyk * 1000 * d, 1.3 * d) / d / 10.0, 2));
            }
        }

        /// <summary>
        /// Geometry model built by CreateGeometryModel. The ua steps swap it for PerimeterModel_ua
        /// and then restore it.
        /// </summary>
        public IPerimeterModel PerimeterModel
        {
            get;
            protected set;
        }

        /// <summary>
        /// Wrapper around PerimeterModel, rebuilt at the end of each CreateGeometryModel. Its
        /// DistanceToUout is set before each measurement.
        /// </summary>
        private PerimeterModel_HDBZ_ua PerimeterModel_ua
        {
            get;
            set;
        }

        public double VEddynMin { get; set; }

        public double VEddynMax { get; set; }

        public EnumDictionary.QdynBasis BasisDyn { get; set; }

        public double VRdcs_PreFactorVRdc
        {
            get;
            protected set;
        }

        public double VRdcs_total
        {
            get;
            protected set;
        }

        /// <summary>
        /// Reset to true in Init and cleared when VEd exceeds VRdmax.
        /// </summary>
        public bool IsVRdmaxOK { get; set; }

        public EDecisiveCalculation DecisiveReinforcement { get; protected set; }

        public int n1 { get; protected set; }

        public int n2 { get; protected set; }

        public int dA
        {
            get
            {
                return this.m_dA;
            }
        }

        public double l_bar_x { get; protected set; }

        public double l_bar_y { get; protected set; }

        public string l_bar_x_Formula { get; protected set; }

        public string l_bar_y_Formula { get; protected set; }

        public double l_bar_x_Slablength { get; protected set; }

        public double l_bar_y_Slablength { get; protected set; }

        public string l_bar_x_Slablength_Formula { get; protected set; }

        public string l_bar_y_Slablength_Formula { get; protected set; }


        /// <summary>
        /// Blade flags and reduced lengths a1, b1 come from CheckIsBladeColumn. A flag is set when
        /// the reduced length differs from the full one by more than 0.01.
        /// </summary>
        public bool aIsBladeColumn
        {
            get;
            internal set;
        }

        public bool bIsBladeColumn
        {
            get;
            internal set;
        }

        public bool IsBladeColumn
        {
            get;
            internal set;
        }

        public double a1
        {
            get;
            internal set;
        }

        public double b1
        {
            get;
            internal set;
        }

        #endregion Proporties

        #region Interface Implemenation

        public T GetService<T>()
        {
            throw new NotImplementedException();
        }

        public object GetService(Type serviceType)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Captures the blade state before recalculating; a change triggers BladeColumnRequest
        /// unless writing back. Init runs CheckIsBladeColumn before it calls Refresh, so inside
        /// Start the state has already changed and no request comes from here.
        /// </summary>
        public void Refresh()
        {
            bool bladeCol = IsBladeColumn;

            DesignCodeCalculationRefresh();

            if (!IsDataWritingBack && bladeCol != IsBladeColumn)
            {
                BladeColumnRequest();
            }
        }

        /// <summary>
        /// IsOk is set from ErrorID even when Init fails. A check that returns false without
        /// setting an ErrorID, such as an accepted new ratio, therefore skips Calculation yet
        /// leaves IsOk true.
        /// </summary>
        public void Start()
        {
            IsRepeated = false;
            if (Init())
            {
                Calculation();
            }

            IsOk = ErrorID == 0;
        }

        public void SetIsRepeated(bool value)
        {
            IsRepeated = value;
        }

        #endregion Interface Implemenation

        #region Methods Static

        /// <summary>
        /// Area inside the column outline. Cases 5–7 use a circle of diameter a, and case 8 with a
        /// &lt; b gives b². Case 10 is a circle of the smaller side plus the straight middle: a 600
        /// and b 400 give 125,664 + 80,000 = 205,664.
        /// </summary>
        private double Calculation_ColumnArea()
        {
            switch (GeoCase)
            {
                case 5:
                case 6:
                case 7:
                    return Math.PI / 4.0 * Math.Pow(a, 2.0);
                case 8:
                    if (a >= b)
                    {
                        return Math.Pow(a, 2.0) - Math.Pow(a - b, 2.0);
                    }

                    return Math.Pow(b, 2.0);
                case 10:
                    if (a >= b)
                    {
                        return Math.PI / 4.0 * Math.Pow(b, 2.0) + b * (a - b);
                    }

                    return Math.PI / 4.0 * Math.Pow(a, 2.0) + a * (b - a);
                case 11:
                    return Math.PI / 4.0 * Math.Pow(b, 2.0) / 2.0 + b * (a - b / 2.0);
                default:
                    return a * b;
            }
        }

        /// <summary>
        /// Moment coefficients per GeoCase default to 0.125 each, and unlisted cases keep those
        /// values.
        /// </summary>
        protected void GetMinRohM()
        {
            double m_x = 0.125, m_y = 0.125;

            switch (GeoCase)
            {
                case 1:
                case 5:
                case 10:
                    m_x = 0.125;
                    m_y = 0.125;
                    break;
                case 2:
                    m_x = 0.25;
                    m_y = 0.125;
                    break;
                case 3:
                    m_x = 0.125;
                    m_y = 0.25;
                    break;
                case 4:
                    m_x = 0.5;
                    m_y = 0.5;
                    break;
                case 6:
                    m_x = 0.25;
                    m_y = 0.125;
                    break;
                case 7:
                    m_x = 0.5;
                    m_y = 0.5;
                    break;
                case 8:
                    m_x = 0.125;
                    m_y = 0.125;
                    break;
                case 9:
                    m_x = 0.25;
                    m_y = 0.125;
                    break;
                case 11:
                    m_x = 0.25;
                    m_y = 0.125;
                    break;
            }

            // Soil types subtract the pressure under the column. A single foundation in auto mode
            // instead scales VEd by 1 − ColumnArea/(lx·ly). Needs ColumnArea from Init.
            double V_Ed_max = m_VEd;
            switch (SlabType)
            {
                case EnumDictionary.SlabTyp.BottomPlate:
                    V_Ed_max = m_VEd - ColumnArea * m_SIGMA_0;
                    break;
                case EnumDictionary.SlabTyp.SingleFoundation:
                    if (IsSigma0Auto)
                    {
                        V_Ed_max = m_VEd * (1.0 - ColumnArea / (m_lx * m_ly));
                    }
                    else
                    {
                        V_Ed_max = m_VEd - ColumnArea * m_SIGMA_0;
                    }

                    break;
                default:
                    V_Ed_max = m_VEd;
                    break;
            }

            // Each ratio is m·V·1.15/(450·d²)·100, rounded up to two places. m 0.125, V 1,000,000
            // and d 250 give 143,750/28,125,000·100 = 0.511 before rounding.
            m_min_roh_Mx = MathPlus.RoundUp(m_x * V_Ed_max * (1.15) / (450.0 * Math.Pow(d, 2.0)) * 100.0, 2);
            m_min_roh_My = MathPlus.RoundUp(m_y * V_Ed_max * (1.15) / (450.0 * Math.Pow(d, 2.0)) * 100.0, 2);
            //Geometric mean
            m_min_roh_M = Math.Sqrt(m_min_roh_Mx * m_min_roh_My);
        }

        /// <summary>
        /// Wraps the request in event args; handlers answer on the request object itself.
        /// </summary>
        protected void OnRequesting(IRequest request)
        {
            Requesting?.Invoke(this, new RequestEventArgs(request));
        }

        /// <summary>
        /// The request ID is the one matching RhoProvider's type with id appended. The first option
        /// becomes the default, and the whole list, including that option, is copied into Options.
        /// Returns null for any other provider type.
        /// </summary>
        public IOptionsRequest GetReinforcementRationOptionsRequest(string id, double minRhoX, double minRhoY, double minRho, double maxRho)
        {
            OptionsRequest request = null;

            List<IRequestOption> options = GetReinforcementRatioRequestOptions(minRhoX, minRhoY, minRho, maxRho);

            if (RhoProvider is rhoSimple)
                request = new OptionsRequest("RhoXYOptionsRequest" + id, options[0]);
            else if (RhoProvider is reinfArea)
                request = new OptionsRequest("RhoAsxAsyOptionsRequest" + id, options[0]);
            else if (RhoProvider is BarCountAndDiameter)
                request = new OptionsRequest("RhoNxNyOptionsRequest" + id, options[0]);
            else if (RhoProvider is BarDistanceAndDiameter)
                request = new OptionsRequest("RhoDxDyOptionsRequest" + id, options[0]);

            if (request != null && options != null)
            {
                for (int i = 0; i <= options.Count - 1; i++)
                {
                    request.Options.Add(options[i]);
                }
            }

            return request;
        }

        /// <summary>
        /// Always holds RhoXYOption with the four limits, followed by Cancel. A provider-specific
        /// option goes first and, when a listed diameter fits both directions, RhoDsxDsyOption goes
        /// second, giving for example NxNy, DsxDsy, XY, Cancel.
        /// </summary>
        public List<IRequestOption> GetReinforcementRatioRequestOptions(double minRhoX, double minRhoY, double minRho, double maxRho)
        {
            List<IRequestOption> opts = null;

            RequestOption roOptionXY = new RequestOption("RhoXYOption", true);
            RequestOption roOptionCancel = new RequestOption("Cancel", false);

            roOptionXY.Params.Add("min_rho_Mx", minRhoX);
            roOptionXY.Params.Add("min_rho_My", minRhoY);
            roOptionXY.Params.Add("min_rho_M", minRho);
            roOptionXY.Params.Add("max_rho_M", maxRho);

            opts = new List<IRequestOption>();
            opts.Add(roOptionXY);
            opts.Add(roOptionCancel);

            if (RhoProvider is reinfArea)
            {
                RequestOption roOptionAsxAsy = new RequestOption("RhoAsxAsyOption", true);

                opts.Insert(0, roOptionAsxAsy);

                reinfArea rhoNxNy = (reinfArea)RhoProvider;
                // Area per direction is dm · rho · 10, rounded up by MathPlus.RoundUp at digit -1.
                roOptionAsxAsy.Params.Add("asx", MathPlus.RoundUp<double>(rhoNxNy[Linear.mm] * minRhoX * 10.0, -1));
                roOptionAsxAsy.Params.Add("asy", MathPlus.RoundUp<double>(rhoNxNy.get_dmY(Linear.mm) * minRhoY * 10.0, -1));
            }

            if (RhoProvider is BarCountAndDiameter)
            {
                BarCountAndDiameter rhoNxNy = (BarCountAndDiameter)RhoProvider;

                double asx_ist = MathPlus.RoundUp<double>(rhoNxNy[Linear.mm] * minRhoX * 10.0, -1);
                double asy_ist = MathPlus.RoundUp<double>(rhoNxNy.get_dmY(Linear.mm) * minRhoY * 10.0, -1);

                // Bar count is the area divided by one bar's area, rounded up. 800 with a diameter
                // of 12 gives 800/113.1 = 7.07 before rounding.
                int Nx = MathPlus.RoundUp<int>(asx_ist / (Math.PI / 4.0 * Math.Pow(rhoNxNy.get_DiameterX(Linear.mm), 2.0)));
                int Ny = MathPlus.RoundUp<int>(asy_ist / (Math.PI / 4.0 * Math.Pow(rhoNxNy.get_DiameterY(Linear.mm), 2.0)));

                RequestOption roOptionNxNy = new RequestOption("RhoNxNyOption", true);
                opts.Insert(0, roOptionNxNy);

                roOptionNxNy.Params.Add("nx", Nx);
                roOptionNxNy.Params.Add("ny", Ny);

                // The diameter that reaches the area with the current bar counts is √(4·As/(n·π)).
                // The first list entry at least that large is offered, and nothing is offered when
                // either direction has no match.
                int dsx = MathPlus.RoundUp<int>(Math.Sqrt((asx_ist * 4) / (rhoNxNy.BarCountX * Math.PI)));
                int dsy = MathPlus.RoundUp<int>(Math.Sqrt((asy_ist * 4) / (rhoNxNy.BarcountY * Math.PI)));

                List<Linear> stli = CurrentDesignCode.STeelDiameter;

                Linear m_currentDiameterX = stli.Where(fruit => fruit.get_Value(Linear.mm) >= dsx).FirstOrDefault();
                Linear m_currentDiameterY = stli.Where(fruit => fruit.get_Value(Linear.mm) >= dsy).FirstOrDefault();

                if (m_currentDiameterX != null && m_currentDiameterY != null)
                {
                    RequestOption roOptionDsxDsy = new RequestOption("RhoDsxDsyOption", true);
                    opts.Insert(1, roOptionDsxDsy);

                    roOptionDsxDsy.Params.Add("dsx", m_currentDiameterX.get_Value(Linear.mm));
                    roOptionDsxDsy.Params.Add("dsy", m_currentDiameterY.get_Value(Linear.mm));
                }
            }

            if (RhoProvider is BarDistanceAndDiameter)
            {
                BarDistanceAndDiameter rhoDxDy = (BarDistanceAndDiameter)RhoProvider;

                double asx_ist = MathPlus.RoundUp<double>(rhoDxDy[Linear.mm] * minRhoX * 10.0, -1);
                double asy_ist = MathPlus.RoundUp<double>(rhoDxDy.get_dmY(Linear.mm) * minRhoY * 10.0, -1);

                // Spacing is 1000 divided by the bars needed per 1000, rounded down. 800 with
                // 12-diameter bars of 113.1 gives 1000/7.07 = 141.4 before rounding.
                int sx = MathPlus.RoundDown<int>(1000.0 / (asx_ist / (Math.PI / 4.0 * Math.Pow(rhoDxDy.get_DiameterX(Linear.mm), 2.0))), -1);
                int sy = MathPlus.RoundDown<int>(1000.0 / (asy_ist / (Math.PI / 4.0 * Math.Pow(rhoDxDy.get_DiameterY(Linear.mm), 2.0))), -1);

                RequestOption roOptionDxDy = new RequestOption("RhoDxDyOption", true);
                opts.Insert(0, roOptionDxDy);

                // Named as the HDB kernel and the spacing page name them: sy is the spacing of the x
                // bars (BarDistanceX), sx that of the y bars.
                roOptionDxDy.Params.Add("sx", sy);
                roOptionDxDy.Params.Add("sy", sx);

                // Bars per 1000 at the current spacing take the place of the bar count in the
                // diameter formula.
                int dsx = MathPlus.RoundUp<int>(Math.Sqrt((asx_ist * 4) / (1000.0 / rhoDxDy.get_BarDistanceX(Linear.mm) * Math.PI)));
                int dsy = MathPlus.RoundUp<int>(Math.Sqrt((asy_ist * 4) / (1000.0 / rhoDxDy.get_BarDistanceY(Linear.mm) * Math.PI)));

                List<Linear> stli = CurrentDesignCode.STeelDiameter;

                Linear m_currentDiameterX = stli.Where(fruit => fruit.get_Value(Linear.mm) >= dsx).FirstOrDefault();
                Linear m_currentDiameterY = stli.Where(fruit => fruit.get_Value(Linear.mm) >= dsy).FirstOrDefault();

                if (m_currentDiameterX != null && m_currentDiameterY != null)
                {
                    RequestOption roOptionDsxDsy = new RequestOption("RhoDsxDsyOption", true);
                    opts.Insert(1, roOptionDsxDsy);

                    roOptionDsxDsy.Params.Add("dsx", m_currentDiameterX.get_Value(Linear.mm));
                    roOptionDsxDsy.Params.Add("dsy", m_currentDiameterY.get_Value(Linear.mm));
                }
            }

            return opts;
        }

        /// <summary>
        /// Applies only to a single foundation with manual sigma0. The floor is half of
        /// VEdInput/(lx·ly), for example 1,200,000/24,000,000·0.5 = 0.025. Writing back passes;
        /// otherwise a Yes answer fails with 1410 and No continues.
        /// </summary>
        protected bool IsSIGMALowerLimitOK()
        {
            if (SlabType.Equals(EnumDictionary.SlabTyp.SingleFoundation) && IsSigma0Auto == false)
            {
                double VEd_Div_AFund = m_VEdInput / (m_lx * m_ly) * 0.5;

                if (m_SIGMA_0 < VEd_Div_AFund)
                {
                    if (IsDataWritingBack)
                    {
                        return (true);
                    }
                    else
                    {
                        ParameterRequest<YesNoRequest> r = new ParameterRequest<YesNoRequest>("Sigma0LessThenVEd_Div_AFund", YesNoRequest.No, new KeyValuePair<string, double>("VEd_Div_AFund", VEd_Div_AFund));
                        OnRequesting(r);

                        if (r.Answer == YesNoRequest.Yes)
                        {
                            ErrorID = 1410;
                            return false;
                        }
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Ceiling of 1.4·VEdInput/(lx·ly) for the same case. Exceeding it always fails with 1411;
        /// the request only informs.
        /// </summary>
        protected bool IsSIGMAUpperLimitOK()
        {
            // Obergrenze für Sigmo0

            if (SlabType.Equals(EnumDictionary.SlabTyp.SingleFoundation) && !IsSigma0Auto)
            {
                double VEd_Div_AFund = m_VEdInput / (m_lx * m_ly) * 1.4;
                if (m_SIGMA_0 > VEd_Div_AFund)
                {
                    if (IsDataWritingBack)
                    {
                        ErrorID = 1411;

                        return (false);
                    }
                    else
                    {
                        ParameterRequest<OkRequest> r = new ParameterRequest<OkRequest>("Sigma0MoreThenVEd_Div_AFund140", OkRequest.Ok, new KeyValuePair<string, double>("VEd_Div_AFund140", VEd_Div_AFund));
                        OnRequesting(r);

                        ErrorID = 1411;
                        return false;
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Fails with 1100 when roh or roh_crit exceeds max_roh, rounded to two places, by more
        /// than 0.0001.
        /// </summary>
        protected bool RohGreaterMaxRoh()
        {
            double uprRoh = Math.Round(max_roh, 2);

            double errt = 0.0001;

            if (uprRoh < roh - errt | uprRoh < roh_crit - errt)
            {
                if (IsDataWritingBack == false)
                    OnRequesting(new ParameterRequest<OkRequest>("RohGreaterMaxRoh", OkRequest.Ok, new KeyValuePair<string, double>("roh", roh), new KeyValuePair<string, double>("maxRoh", uprRoh)));

                ErrorID = 1100;

                return false;
            }

            return true;
        }

        /// <summary>
        /// Fails when GetMinRohM's mean ratio is above roh or roh_crit. Below max_roh it offers new
        /// ratios: any answer except Cancel sets IsRepeated for a rerun, and Cancel sets 100. Above
        /// max_roh it sets 100 and only raises an information request. An unmet minimum always
        /// returns false.
        /// </summary>
        virtual protected bool RohGreaterEqualMinRoh_MinMoments()
        {
            GetMinRohM();

            double buffm_min_roh_M = Math.Round(m_min_roh_M, 2);

            double errt = 0.0001;

            if (buffm_min_roh_M > roh + errt | buffm_min_roh_M > roh_crit + errt)
            {
                // Writing back fails at once with 100, whatever the size of the minimum.
                if (buffm_min_roh_M > max_roh)
                {
                    ErrorID = 100;
                }

                if (IsDataWritingBack)
                {
                    ErrorID = 100;
                    return false;
                }

                if (buffm_min_roh_M <= max_roh)
                {
                    IOptionsRequest r;
                    r = GetReinforcementRationOptionsRequest("MinRoh", m_min_roh_Mx, m_min_roh_My, buffm_min_roh_M, max_roh);

                    // A null request, from an unknown provider type, fails without setting an
                    // ErrorID.
                    if (r == null) return false;

                    OnRequesting(r);

                    if (r.Answer.ID != "Cancel")
                    {
                        IsRepeated = true;
                        return false;
                    }
                    else
                    {
                        ErrorID = 100;
                        return false;
                    }
                }
                else
                {
                    // A minimum above max_roh cannot be reached with a new ratio, so only the
                    // values are shown; ErrorID 100 was already set above.
                    ParameterRequest<YesNoRequest> r = new ParameterRequest<YesNoRequest>("RohGreaterEqualMinRoh", YesNoRequest.No);
                    r.Params.Add("min_roh_Mx", m_min_roh_Mx);
                    r.Params.Add("min_roh_My", m_min_roh_My);
                    r.Params.Add("min_roh_M", buffm_min_roh_M);
                    r.Params.Add("max_roh_M", max_roh);

                    OnRequesting(r);

                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Same pattern as the minimum-moment check, using MinRoh_NA9_3_1_1 for all three ratio
        /// limits. ETAD and a false m_RohGreaterEqualMinRohIsError pass at once.
        /// </summary>
        virtual protected bool RohGreaterEqualMinRoh_NA9_3_1_1()
        {
            if (DesignCode.Equals("ETAD"))
            {
                return true;
            }

            double buffmin_roh = MinRoh_NA9_3_1_1;

            double errt = 0.0001;

            if (m_RohGreaterEqualMinRohIsError)
            {
                if (buffmin_roh > roh + errt ||
                    buffmin_roh > roh_crit + errt)
                {
                    if (buffmin_roh > max_roh)
                    {
                        ErrorID = 100;
                    }

                    if (IsDataWritingBack)
                    {
                        ErrorID = 100;

                        return false;
                    }

                    if (buffmin_roh > max_roh)
                    {
                        ParameterRequest<YesNoRequest> r;
                        r = new ParameterRequest<YesNoRequest>("RohGreaterEqualMinRoh", YesNoRequest.No);
                        r.Params.Add("min_roh_Mx", m_min_roh_Mx);
                        r.Params.Add("min_roh_My", m_min_roh_My);
                        r.Params.Add("min_roh_M", buffmin_roh);
                        r.Params.Add("max_roh_M", max_roh);

                        OnRequesting(r);

                        return false;
                    }
                    else
                    {
                        IOptionsRequest r;
                        r = GetReinforcementRationOptionsRequest("MinRoh_NA9_3_1_1", buffmin_roh, buffmin_roh, buffmin_roh, max_roh);
                        OnRequesting(r);

                        if (r.Answer.ID == "Cancel")
                        {
                            ErrorID = 100;
                            return false;
                        }
                        else
                        {
                            IsRepeated = true;
                            return false;
                        }
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// For single foundations, fails with 1400 when ls of the critical section reaches beyond
        /// m_ax by more than 0.001.
        /// </summary>
        protected bool IsSingleFoundationlsAcritOK()
        {
            if (SlabType == EnumDictionary.SlabTyp.SingleFoundation && m_ls_Acrit > m_ax + 0.001)
            {
                if (!IsDataWritingBack)
                {
                    OnRequesting(new OkSimpleRequest("LsAcritGreaterASingleFoundation"));
                }

                ErrorID = 1400;

                return false;
            }

            return true;
        }

        /// <summary>
        /// Sets 10 before anything else and needs Calculation_VRd_max to have run. If a ratio up to
        /// max_roh would meet VRdmax and the user accepts it, returns false with IsRepeated set.
        /// Otherwise raises the switch question or the error note and clears IsVRdmaxOK.
        /// </summary>
        protected bool IsVEdLittleEqualVRdmaxOK()
        {
            if (IsVEdGreaterVRdmax())
            {
                ErrorID = 10;

                // Berechnung Roherf für VEd <= VRd_max

                Calculation_RohVRdmax();

                if (m_erf_roh > 0.0 && m_erf_roh <= max_roh)
                {
                    if (VEdGreaterVRdmaxIncreaseRohRequest())
                    {
                        return false;
                    }
                }

                if (!IsDataWritingBack)
                {
                    if (IsItPossibleToSwitchToSteelShearHead)
                    {
                        ParameterRequest<YesNoRequest> r = new ParameterRequest<YesNoRequest>("VEdGreaterVRdmaxSwitchToSteelShearHead", YesNoRequest.No);
                        OnRequesting(r);
                    }
                    else
                    {
                        OnRequesting(new OkSimpleRequest("VEdGreaterVRdmaxError"));
                    }
                }

                IsVRdmaxOK = false;

                return false;
            }

            return true;
        }

        /// <summary>
        /// True only when a request was raised and accepted. The caller then returns false for a
        /// rerun.
        /// </summary>
        virtual protected bool VEdGreaterVRdmaxIncreaseRohRequest()
        {
            if (IsDataWritingBack == false)
            {
                if (m_erf_roh <= max_roh)
                {
                    IOptionsRequest r;
                    r = GetReinforcementRationOptionsRequest("VEdGreaterVRdmax", m_erf_roh, m_erf_roh, m_erf_roh, max_roh);

                    OnRequesting(r);

                    if (r.Answer.ID != "Cancel")
                    {
                        IsRepeated = true;
                        return true;
                    }

                    return false;
                }

                return false;
            }

            return false;
        }

        /// <summary>
        /// Always returns true. Dynamic load must be present with its ratio at or below the limit,
        /// and the static checks of IsShearReinforcementNecessary must not call for elements. It
        /// then raises a note and sets ErrorID back to 0.
        /// </summary>
        protected bool IsConstructiveReinforcementForDynamicsOK()
        {
            // konstruktive Bewehrung nach 14.2.1 pos. 3

            if (VEddynMax > 0.001 && m_VEddynMax_Vrdct <= m_LimitDynSigmaMin_fcdflat)
            {
                if ((this.SlabType == EnumDictionary.SlabTyp.BottomPlate ||
                    this.SlabType == EnumDictionary.SlabTyp.SingleFoundation) ||
                    !(m_vEdcrit_m > m_vRd_ct_m_crit))
                {
                    if ((this.SlabType != EnumDictionary.SlabTyp.BottomPlate &&
                        this.SlabType != EnumDictionary.SlabTyp.SingleFoundation) ||
                        !((m_VEd_BetaFak > VRdc)))
                    {
                        if (!((m_VEd_BetaFak +
                                (m_SIGMA_0_RedFactor * m_Acrit * m_SIGMA_0 * BetaFactor) > VRdmax)))
                        {
                            if (!(DesignCode != "ETAD" && (m_VEdInput * BetaFactor) > m_VRd_max_u0))
                            {
                                ErrorID = 170;// Dynamic_structural_reinforcement

                                if (!IsDataWritingBack)
                                {
                                    OnRequesting(new OkSimpleRequest("DynamicStructuralReinforcement"));
                                }

                                ErrorID = 0;
                            }
                        }
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Always returns true; warns only when special construction is needed without the plus
        /// version.
        /// </summary>
        protected bool IsMaxSlabHeightOK()
        {
            if (IsSpecialConstruction && !IsPlusVersionActive && !IsDataWritingBack)
            {
                ParameterRequest<OkRequest> r = new ParameterRequest<OkRequest>("maxSlabHeightisExceeded", OkRequest.Ok);
                r.Params.Add("maxSlabHeight", maxSlabHeight);
                OnRequesting(r);
            }

            return true;
        }

        /// <summary>
        /// A Yes answer to the mismatch question fails with 200; No continues.
        /// </summary>
        protected bool IsCurrentPerimeterShapeCorrespondToCurrentGeocase()
        {
            if (this.PerimeterModel.EdgeType != this.PerimeterModel.CurrentPerimeterShape.EdgeType
                && !IsDataWritingBack)
            {
                ParameterRequest<YesNoRequest> r = new ParameterRequest<YesNoRequest>("CurrentPerimeterShapeDoesNotMatchCurrentGeocase", YesNoRequest.No);

                OnRequesting(r);

                if (r.Answer == YesNoRequest.Yes)
                {
                    ErrorID = 200;

                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Informs only; needs the ua perimeter to exist with collisions.
        /// </summary>
        public void UaHasCollisionsRequest()
        {
            if (!IsDataWritingBack && this.PerimeterService["ua"] != null && this.PerimeterService["ua"].HasCollisions)
            {
                ParameterRequest<OkRequest> r = new ParameterRequest<OkRequest>("HDBZUaHasCollisions", OkRequest.Ok);
                OnRequesting(r);
            }
        }

        #region Rechenroutinen

        /// <summary>
        /// Face perimeter u0 per GeoCase, using the reduced a1 and b1 minus opening losses. Case 1
        /// with a1 400 and b1 300 and no openings gives 1400. Case 11 and unlisted cases stay at 0.
        /// </summary>
        protected void Calculation_u0()
        {
            m_u0 = 0.0;

            switch (GeoCase)
            {
                case 1:
                case 2:
                case 3:
                case 4:
                    Get_du0_holes();
                    m_u0 = 2.0 * (a1 + b1) - m_du0;
                    break;
                case 5:
                case 6:
                case 7:
                    Get_du0_holes();
                    m_u0 = Math.PI * a - m_du0;
                    break;
                case 8:
                    m_u0 = 4.0 * a;
                    Get_du0_holes();
                    m_u0 -= m_du0;
                    break;
                case 9:
                    m_u0 = 2.0 * (a1 + b1);
                    Get_du0_holes();
                    m_u0 -= m_du0;
                    break;
                case 10:
                    Get_du0_holes();
                    if (a >= b)
                    {
                        m_u0 = b1 * Math.PI + 2 * (a1 - b1) - m_du0;
                    }
                    else
                    {
                        m_u0 = a1 * Math.PI + 2 * (b1 - a1) - m_du0;
                    }
                    break;
            }
        }

        /// <summary>
        /// Rebuilds the m_PerimeterID perimeter at distance ls, overwriting that entry. Returns its
        /// net length in mm and keeps gross minus net in m_dui.
        /// </summary>
        protected double Calculation_u(double ls)
        {
            PerimeterCalculation.SetUiPerimeter(m_PerimeterID, ls, false);
            m_dui = PerimeterService[m_PerimeterID].Gross[Linear.mm] - PerimeterService[m_PerimeterID].Net[Linear.mm];

            return (PerimeterService[m_PerimeterID].Net[Linear.mm]);
        }

        /// <summary>
        /// Starts at 0.18/m_GAMMA_C, which is 0.12. A u0 above 12·m_dm_crit scales it by
        /// 12·m_dm_crit/u0 with a floor of 0.15/m_GAMMA_C: u0 3000 and m_dm_crit 200 give 0.096,
        /// raised to 0.1. The branches below replace this value rather than build on it.
        /// </summary>
        virtual protected void Calculation_CRdc()
        {
            m_CRdc_ucrit = 0.18 / m_GAMMA_C;

            if (m_u0 > 12.0 * m_dm_crit)
            {
                m_CRdc_ucrit = m_CRdc_ucrit * 12.0 * m_dm_crit / m_u0;
                m_CRdc_ucrit = Math.Max(m_CRdc_ucrit, 0.15 / m_GAMMA_C);
            }
            if (
                (GeoCase != 8 && GeoCase != 9) && (this.SlabType == EnumDictionary.SlabTyp.CastInSituSlab ||
                 this.SlabType == EnumDictionary.SlabTyp.PrefabricatedSlab) &&
                (m_u0 / m_dm_crit < 4.0))
            {
                // Short perimeters in slabs: a u0/m_dm_crit of 3 gives 0.12·(0.3 + 0.6) = 0.108.
                m_CRdc_ucrit = Math.Max(0.18 / m_GAMMA_C * (0.1 * m_u0 / m_dm_crit + 0.6), 0.15 / m_GAMMA_C);
            }
            else if (this.SlabType == EnumDictionary.SlabTyp.BottomPlate ||
                     this.SlabType == EnumDictionary.SlabTyp.SingleFoundation)
            {
                // Soil types use 0.1, raised by 1.2 to 0.12 except for ETAD or for a single
                // foundation with m_ax/d ≤ 2.
                this.m_CRdc_ucrit = 0.15 / this.m_GAMMA_C;
                if (DesignCode != "ETAD" && !(SlabType == EnumDictionary.SlabTyp.SingleFoundation && m_ax / d <= 2.0))
                {
                    this.m_CRdc_ucrit *= 1.2;
                }
            }

            // Resistance per length, floored at the minimum. m_CRdc_VRdMax and r keep this state
            // for the VRdmax path.
            m_vRd_ct_m_crit = m_CRdc_ucrit * m_kappa * Math.Pow(roh_crit * fck, 1.0 / 3.0) * m_dm_crit;
            m_vRd_ct_m_crit = Math.Max(m_vRd_ct_m_crit, m_min_vRd_ct_m_crit);
            m_CRdc_VRdMax = m_CRdc_ucrit;
            r = m_vRd_ct_m_crit;

            // For ETAD edge and corner cases in slabs, CRdc goes back to 0.12 for the resistance
            // only; m_CRdc_VRdMax and r keep the value from above.
            if (DesignCode == "ETAD" && (this.SlabType == EnumDictionary.SlabTyp.CastInSituSlab ||
                                         this.SlabType == EnumDictionary.SlabTyp.PrefabricatedSlab) &&
                (GeoCase == 2 || GeoCase == 3 || GeoCase == 4 || GeoCase == 6 || GeoCase == 7))
            {
                m_CRdc_ucrit = 0.18 / m_GAMMA_C;
                m_vRd_ct_m_crit = m_CRdc_ucrit * m_kappa * Math.Pow(roh_crit * fck, 1.0 / 3.0) * m_dm_crit;
                m_vRd_ct_m_crit = Math.Max(m_vRd_ct_m_crit, m_min_vRd_ct_m_crit);
            }

            // Außerhalb des kritischen Schnittes

            // Kappa für außerhalb des Stützenbereiches nutzen
            m_kappa_a = Math.Min(2.0, 1.0 + Math.Sqrt(200.0 / d));

            // The outside minimum uses d and kappa_a with the same 0.0525 to 0.0375 ramp between
            // 600 and 800.
            m_min_vRd_ct_m_a = 0.0525 / m_GAMMA_C * Math.Pow(m_kappa_a, 1.5) * Math.Sqrt(fck) * (d);
            if (d >= maxSlabHeight)
            {
                m_min_vRd_ct_m_a = (0.0375) / m_GAMMA_C * Math.Pow(m_kappa_a, 1.5) * Math.Sqrt(fck) * (d);
            }
            else if (d > 600)
            {
                m_min_vRd_ct_m_a = (0.0525 - (0.015 * (d - 600.0) / (200.0))) / m_GAMMA_C * Math.Pow(m_kappa_a, 1.5) * Math.Sqrt(fck) * (d);
            }

            // Outside CRdc is 0.1, times 1.2 except for ETAD.
            m_CRdc_a = 0.15 / m_GAMMA_C;
            if (DesignCode != "ETAD")
            {
                m_CRdc_a *= 1.2;
            }

            m_vRd_ct_m_a = m_CRdc_a * m_kappa_a * Math.Pow(roh_crit * fck, 1.0 / 3.0) * m_dm_crit;
            m_vRd_ct_m_a = Math.Max(m_vRd_ct_m_a, m_min_vRd_ct_m_a);
        }

        /// <summary>
        /// Sets VRdc per SlabType, deducts soil pressure from m_VEd, then derives the per-length
        /// load and VRdc_HDBZ. Needs Calculation_CRdc first. Every call deducts from m_VEd again.
        /// </summary>
        protected virtual void Calculation_VRdc()
        {
            m_ls_Acrit = 0.0;
            m_Acrit = 0.0;

            switch (SlabType)
            {
                case EnumDictionary.SlabTyp.SingleFoundation:
                    Get_VRdc_acrit();
                    if (m_VRdc_1_1 < m_min_vRd_ct_m_crit * m_ucrit)
                    {
                        m_VRdc_1_1 = m_min_vRd_ct_m_crit * m_ucrit;
                        // When the floor applies, auto sigma0 is recomputed so that Acrit·σ·β
                        // equals V/(1 − Acrit/(lx·ly)) − V, where V is the floored resistance.
                        if (IsSigma0Auto)
                            m_SIGMA_0 = (m_VRdc_1_1 / (1 - m_Acrit / (m_lx * m_ly)) - m_VRdc_1_1) / m_Acrit / this.BetaFactor;
                    }

                    VRdc = m_VRdc_1_1;

                    // The deduction uses the σ from the search above, so auto mode subtracts the
                    // computed pressure.
                    m_VEd = m_VEd - m_Acrit * m_SIGMA_0;

                    break;
                case EnumDictionary.SlabTyp.BottomPlate:
                    if (!IsSoilPressureIterative)
                    {
                        m_ucrit = Calculation_u(m_dm_crit);
                        m_ucrit_ls_Acrit = m_ucrit;
                        m_ls_Acrit = m_dm_crit;
                        m_Acrit = GetAcrit(m_ls_Acrit);

                        m_VEd -= m_SIGMA_0_RedFactor * m_Acrit * m_SIGMA_0;

                        // The non-iterative bottom plate fixes ls at m_dm_crit, deducts half the
                        // soil pressure and doubles the resistance along ucrit.
                        VRdc = m_vRd_ct_m_crit * m_ucrit * 2.0;
                        m_VEd_BetaFak_VRdcs = (m_VEdInput - m_SIGMA_0_RedFactor * m_Acrit * m_SIGMA_0) * BetaFactor;
                    }
                    else
                    {
                        Get_VRdc_acrit();
                        if (m_VRdc_1_1 < m_min_vRd_ct_m_crit * m_ucrit)
                        {
                            m_VRdc_1_1 = m_min_vRd_ct_m_crit * m_ucrit;
                        }

                        VRdc = m_VRdc_1_1;

                        m_VEd -= m_Acrit * m_SIGMA_0;
                    }

                    break;

                default:
                    // Slabs measure ucrit at 1.5·m_dm_crit and deduct nothing.
                    m_ucrit = Calculation_u(m_ucrit_fac * m_dm_crit);
                    VRdc = m_vRd_ct_m_crit * m_ucrit;

                    m_VEd_BetaFak_VRdcs = (m_VEd * BetaFactor);

                    break;
            }

            // From here on m_VEd is the deducted load, and the per-length value uses the ucrit of
            // whichever branch ran.
            m_VEd_BetaFak = m_VEd * BetaFactor;
            m_vEdcrit_m = m_VEd_BetaFak / m_ucrit;

            InnerPerimeterType = m_TempPerimeterType;

            // nach DbE für VRd_HDBZ = 0.57;
            double k_Faktor = 0.57;

            // Multiplies 2·m_dm_crit/m_ls_Acrit onto CRdc·kappa·roh_crit^(1/3)·√fck. The force
            // result is floored at Vmin.
            m_vRdc_HDBZ_m2 = m_CRdc_ucrit * m_kappa * Math.Pow(roh_crit, 1.0 / 3.0) * k_Faktor * Math.Sqrt(fck) * 2.0 * m_dm_crit / m_ls_Acrit;
            VRdc_HDBZ = m_vRdc_HDBZ_m2 * m_ucrit * m_dm_crit;
            VRdc_HDBZ = Math.Max(VRdc_HDBZ, Vmin);
        }

        /// <summary>
        /// Searches ls between 0.001 and 2.5·m_dm_crit for the smallest sum of soil reaction
        /// β·σ·Acrit and resistance at ls. Each round samples ten points, then narrows to the two
        /// steps around the minimum, or one step at an end, cutting the step by 5 or 10. It stops
        /// below 0.00001; from m_dm_crit 200 with an inner minimum that takes eleven rounds of ten
        /// Calculation_u calls.
        /// </summary>
        private void Calculation_VRdc_acrit()
        {
            double m_ls_from = 0.001;
            double m_ls_to = 2.5 * m_dm_crit;

            m_A0 = ColumneSurface;

            double step_min = 0.00001;

            double[] AVd = new double[10];
            {
                // Statt anzunehmen, dass die Einflusslinie für Momente zwischen ls=0 und ls=1.8d linear verläuft,
                // wird eine Iteration mit 10 Schritten durchgeführt.

                double m_ls_diff = (m_ls_to - m_ls_from) / 10.0;

                do
                {
                    m_ls_diff = (m_ls_to - m_ls_from) / 10.0;

                    for (int n = 0; n < 10; n++)
                    {
                        m_ls_Acrit = m_ls_from + n * m_ls_diff;

                        m_VRdc_1_1 = m_CRdc_ucrit * m_kappa * Math.Pow(roh_crit * fck, 1.0 / 3.0) * 2 * m_dm_crit / m_ls_Acrit * Calculation_u(m_ls_Acrit) * m_dm_crit;
                        m_Acrit = GetAcrit(m_ls_Acrit);

                        AVd[n] = BetaFactor * m_SIGMA_0 * m_Acrit + m_VRdc_1_1;
                    }

                    int back_temp = 0;
                    double AVd_temp = AVd[0];

                    for (int n = 0; n < 10; n++)
                    {
                        if (AVd[n] < AVd_temp)
                        {
                            back_temp = n;
                            AVd_temp = AVd[n];
                        }
                    }

                    // Samples run from m_ls_from to m_ls_from plus nine steps, so the upper bound
                    // itself is never evaluated.
                    if (m_ls_diff >= step_min)
                    {
                        switch (back_temp)
                        {
                            case 0:
                                m_ls_to = m_ls_from + m_ls_diff;
                                break;
                            case 9:
                                m_ls_from = m_ls_to - m_ls_diff;
                                break;
                            default:
                                m_ls_to = m_ls_from + (back_temp + 1) * m_ls_diff;
                                m_ls_from = m_ls_from + (back_temp - 1) * m_ls_diff;
                                break;
                        }
                    }
                }
                while (m_ls_diff >= step_min);
            }

            // ls is capped at 2·m_dm_crit and the resistance, Acrit and perimeter are recomputed
            // at that value.
            m_ls_Acrit = Math.Min(2.0 * m_dm_crit, m_ls_from);
            m_VRdc_1_1 = m_CRdc_ucrit * m_kappa * Math.Pow(roh_crit * fck, 1.0 / 3.0) * 2 * m_dm_crit / m_ls_Acrit * Calculation_u(m_ls_Acrit) * m_dm_crit;
            m_Acrit = GetAcrit(m_ls_Acrit);
            m_ucrit_ls_Acrit = Calculation_u(m_ls_Acrit);

            m_Acrit_VRd_sy = GetAcrit(m_ls_Acrit);
        }

        /// <summary>
        /// The factor comes from d, kept between 1.5 and 2.35, or is 1.4 with DIN4149. Slabs use
        /// r·ucrit. Soil types add the soil reaction in Acrit to factor·VRdc_HDBZ, or divide by 1 −
        /// Acrit/(lx·ly) in auto mode. Needs Calculation_VRdc first.
        /// </summary>
        protected virtual void Calculation_VRd_max()
        {
            switch (SlabType)
            {
                case EnumDictionary.SlabTyp.CastInSituSlab:
                case EnumDictionary.SlabTyp.PrefabricatedSlab:
                    m_VRdMaxPreFactor = Math.Min(2.35, Math.Max(1.5, MathPlus.Interpolation(1000.0, 2.35, 1600.0, 1.5, d)));
                    if (this.DIN4149)
                    {
                        m_VRdMaxPreFactor = 1.4;
                    }

                    VRdmax = m_VRdMaxPreFactor * r * m_ucrit;

                    break;
                case EnumDictionary.SlabTyp.SingleFoundation:
                    m_VRdMaxPreFactor = Math.Min(2.35, Math.Max(1.5, MathPlus.Interpolation(1000.0, 2.35, 1600.0, 1.5, d)));

                    if (DIN4149)
                    {
                        m_VRdMaxPreFactor = 1.4;
                    }

                    if (IsSigma0Auto)
                    {
                        VRdmax = m_VRdMaxPreFactor * VRdc_HDBZ / (1.0 - this.m_Acrit / (this.m_lx * this.m_ly));
                    }
                    else
                    {
                        VRdmax = m_VRdMaxPreFactor * VRdc_HDBZ + m_Acrit * m_SIGMA_0 * BetaFactor;
                    }

                    break;
                case EnumDictionary.SlabTyp.BottomPlate:

                    m_VRdMaxPreFactor = Math.Min(2.35, Math.Max(1.5, MathPlus.Interpolation(1000.0, 2.35, 1600.0, 1.5, d)));
                    if (DIN4149)
                    {
                        m_VRdMaxPreFactor = 1.4;
                    }

                    if (!IsSoilPressureIterative)
                    {
                        VRdmax = m_VRdMaxPreFactor * VRdc_HDBZ + m_SIGMA_0_RedFactor * m_Acrit * m_SIGMA_0 * BetaFactor;
                    }
                    else
                    {
                        VRdmax = m_VRdMaxPreFactor * VRdc_HDBZ + m_Acrit * m_SIGMA_0 * BetaFactor;
                    }

                    break;
            }

            // VRdmax per length on the same ucrit.
            m_vRd_max_m = VRdmax / m_ucrit;
        }

        /// <summary>
        /// ETAD takes VRdc. Other codes use 0.4·red·fcd·u0·m_dm_crit plus soil, with red = 0.6·(1 −
        /// fck/250); fck 30 gives 0.528.
        /// </summary>
        protected void Calculation_VRd_max_u0()
        {
            if (DesignCode == "ETAD")
            {
                m_VRd_max_u0 = VRdc;
                return;
            }

            Calculation_u0_VRd_max();

            double red = 0.6 * (1.0 - fck / 250.0);
            if (SlabType == EnumDictionary.SlabTyp.SingleFoundation && IsSigma0Auto)
            {
                // Auto sigma0 divides by the area share outside the face section instead of adding
                // a soil term.
                m_VRd_max_u0 = 0.4 * red * fcd * m_u0_VRd_max * m_dm_crit / (1.0 - m_ASt_u0 / (m_lx * m_ly));
            }
            else
            {
                m_VRd_max_u0 = 0.4 * red * fcd * m_u0_VRd_max * m_dm_crit + m_ASt_u0 * m_SIGMA_0 * BetaFactor;
            }
        }

        /// <summary>
        /// Counts only the sides away from a free edge, for example a1 + 2·b1 in case 2 and a1 + b1
        /// in case 4.
        /// </summary>
        virtual protected void Calculation_u0_VRd_max()
        {
            m_u0_VRd_max = 0.0;

            Get_du0_holes();

            switch (GeoCase)
            {
                case 1:
                    m_u0_VRd_max = 2.0 * (a1 + b1) - m_du0;
                    m_ASt_u0 = a1 * b1;
                    break;
                case 2:
                    m_u0_VRd_max = a1 + 2.0 * b1 - m_du0;
                    m_ASt_u0 = a1 * b1;
                    break;
                case 3:
                    m_u0_VRd_max = b1 + 2.0 * a1 - m_du0;
                    m_ASt_u0 = a1 * b1;
                    break;
                case 4:
                    m_u0_VRd_max = b1 + a1 - m_du0;
                    m_ASt_u0 = a1 * b1;
                    break;
                case 5:
                    m_u0_VRd_max = Math.PI * a - m_du0;
                    m_ASt_u0 = Math.PI / 4.0 * Math.Pow(a1, 2.0);
                    break;
                case 6:
                    // Circles at an edge become a square of equal area. a 400 gives √125,664 =
                    // 354.5, so three sides make 1063.5 before openings.
                    double _d = Math.Sqrt(Math.PI / 4.0 * Math.Pow(a, 2.0));
                    m_u0_VRd_max = _d + 2.0 * _d - m_du0;
                    m_ASt_u0 = Math.Pow(_d, 2.0);
                    break;
                case 7:
                    double _d_ = Math.Sqrt(Math.PI / 4.0 * Math.Pow(a, 2.0));
                    m_u0_VRd_max = _d_ + _d_ - m_du0;
                    m_ASt_u0 = Math.Pow(_d_, 2.0);
                    break;
                case 8:
                    m_u0_VRd_max = 2.0 * a;
                    m_ASt_u0 = Math.Pow(a, 2.0) - Math.Pow(a - b, 2.0);
                    break;
                case 9:
                    m_u0_VRd_max = a1 + 2.0 * b1 - m_du0;
                    m_ASt_u0 = a1 * b1;
                    break;
                case 10:
                    if (a >= b)
                    {
                        m_u0_VRd_max = b1 * Math.PI + 2 * (a1 - b1) - m_du0;
                        m_ASt_u0 = Math.PI * Math.Pow(b1 / 2.0, 2.0) + (a1 - b1) * b1;
                    }
                    else
                    {
                        m_u0_VRd_max = a1 * Math.PI + 2 * (b1 - a1) - m_du0;
                        m_ASt_u0 = Math.PI * Math.Pow(a1 / 2.0, 2.0) + (b1 - a1) * a1;
                    }
                    break;
            }
        }

        /// <summary>
        /// Ratios are taken against vRd_ct·ucrit, so this runs after Calculation_VRdc. VEddynMin
        /// 200 against 500 with BetaDyn 0 gives a limit of 0.5 + 0.45·0.4 = 0.68, and the limit is
        /// capped at 0.9.
        /// </summary>
        protected void Calculation_Dynamic()
        {
            m_Beta_dynFak = 1.0 + BetaDyn / 100.0;

            m_VEddynMax_Vrdct = Math.Abs(m_Beta_dynFak * VEddynMax) / Math.Abs(m_vRd_ct_m_crit * m_ucrit);
            m_LimitDynSigmaMin_fcdflat = Math.Min(0.9, 0.5 + 0.45 * Math.Abs(m_Beta_dynFak * VEddynMin) / Math.Abs(m_vRd_ct_m_crit * m_ucrit));
        }

        protected bool Calculation_erfls()
        {
            if (IsSafeArrangement)
                return Calculation_erfls_With_GivenArrangement();
            else
                return Calculation_erfls_Without_GivenArrangement();
        }

        /// <summary>
        /// Tries n = 1 to 50, for example n 1 gives ls 0.8·d with 2 rings. It stops when β·VEd_out
        /// fits within VRdc_a, when a single foundation passes m_maxls, or at 50. It returns false
        /// once the 50th try ran. The model is named with dA 10.
        /// </summary>
        protected bool Calculation_erfls_Without_GivenArrangement()
        {
            string buffPerimeterID = m_PerimeterID;
            m_PerimeterID = "ua";

            IPerimeterModel pm = this.PerimeterModel;
            this.PerimeterModel = PerimeterModel_ua;

            HDBZPositionForUoutFactory uoutFactory = new HDBZPositionForUoutFactory();

            ArrangementModel model = new ArrangementModel(this.ServiceContainer);
            model.GeometryModel = this.PerimeterModel;
            model.ArrangementType = ((this.ArrangementType == EHdbZArrangement.None) ? EHdbZArrangement.Smooth_borderline_section : this.ArrangementType);
            model.SlabType = this.SlabType;
            model.lx = this.lx;
            model.ly = this.ly;

            SetHdbzName(10);
            model.HDBZName = HdbzName;
            IHDBZArrangementStrategy strategy = HDBZArrangementStrategyFactory.GetHDBZArrangementStrategy();

            int n = 0;
            do
            {
                n++;
                m_erf_ls = (0.3 + 0.5 * n) * d;

                // (ls − 0.3·d)/(0.5·d) equals n, so RingCount is n + 1.
                model.RingCount = MathPlus.Round<int>((m_erf_ls - 0.3 * d) / (0.5 * d), 0) + 1;

                Arrangement = strategy.GetArrangement(model);

                // continue inside a do-while jumps to the loop test, which then reads the previous
                // try's VEd_out and VRdc_a.
                if (Arrangement?.Elements is null || Arrangement.Elements.Count == 0)
                    continue;

                // The area comes from the perimeter with DistanceToUout 1.3·d, and the length ua
                // from the one with 1.5·d.
                PerimeterModel_ua.DistanceToUout = 1.3 * d;
                uoutFactory.CreateHDBZPositions(Arrangement, PerimeterModel_ua);
                PerimeterCalculation.SetUiPerimeter(m_PerimeterID, m_erf_ls, false);
                m_Acrit_lsw = GetPolygonArea(PerimeterService[m_PerimeterID].Net);

                PerimeterModel_ua.DistanceToUout = 1.5 * d;
                PerimeterCalculation.SetUiPerimeter(m_PerimeterID, m_erf_ls, false);
                m_ua = PerimeterService[m_PerimeterID].Net[Linear.mm];

                Calculation_VRdc_a();
                if (SlabType == EnumDictionary.SlabTyp.SingleFoundation)
                {
                    if (m_erf_ls > m_maxls + 0.01) break;
                }
            }
            while (!(m_VEd_out * m_BETA_red <= m_VRdc_a) && n < 50);

            // Restores the perimeter ID and model, also after a break.
            m_PerimeterID = buffPerimeterID;
            this.PerimeterModel = pm;
            return n < 50;
        }

        /// <summary>
        /// Needs a non-empty Arrangement, because Max throws on an empty sequence. The outer ring
        /// number minus one is the n in ls = (0.3 + 0.5·n)·d, which matches the search's RingCount
        /// of n + 1.
        /// </summary>
        protected bool Calculation_erfls_With_GivenArrangement()
        {
            string buffPerimeterID = m_PerimeterID;
            m_PerimeterID = "ua";

            IPerimeterModel pm = this.PerimeterModel;
            this.PerimeterModel = PerimeterModel_ua;

            HDBZPositionForUoutFactory uoutFactory = new HDBZPositionForUoutFactory();

            int ri_me = Arrangement.Elements.Max(m => m.RingNumber) - 1;

            m_erf_ls = (0.3 + 0.5 * ri_me) * d;
            PerimeterModel_ua.DistanceToUout = 1.3 * d;
            uoutFactory.CreateHDBZPositions(Arrangement, PerimeterModel_ua);
            PerimeterCalculation.SetUiPerimeter(m_PerimeterID, m_erf_ls, false);
            m_Acrit_lsw = GetPolygonArea(PerimeterService[m_PerimeterID].Net);

            PerimeterModel_ua.DistanceToUout = 1.5 * d;
            PerimeterCalculation.SetUiPerimeter(m_PerimeterID, m_erf_ls, false);
            m_ua = PerimeterService[m_PerimeterID].Net[Linear.mm];

            Calculation_VRdc_a();

            m_PerimeterID = buffPerimeterID;
            this.PerimeterModel = pm;

            return true;
        }

        #endregion

        #endregion Method Overridables

        #region IRefreshImplentation

        /// <summary>
        /// Rebuilds the blade state and the model, then sets the displayed ucrit. Slabs use
        /// 2·d_crit. Soil types use the last m_ls_Acrit, or 0.8·d for foundations and 1.0·d for
        /// bottom plates while none exists.
        /// </summary>
        virtual public void DesignCodeCalculationRefresh()
        {
            CheckIsBladeColumn();

            if (PerimeterCalculation != null)
            {
                switch (SlabType)
                {
                    case EnumDictionary.SlabTyp.CastInSituSlab:
                    case EnumDictionary.SlabTyp.PrefabricatedSlab:
                        PerimeterCalculation.SetUcritPerimeter(2.0 * d_crit);
                        break;
                    case EnumDictionary.SlabTyp.SingleFoundation:
                        if (m_ls_Acrit > 0)
                            PerimeterCalculation.SetUiPerimeter("ucrit", m_ls_Acrit, false);
                        else
                            PerimeterCalculation.SetUiPerimeter("ucrit", 0.8 * d, false);
                        break;
                    case EnumDictionary.SlabTyp.BottomPlate:
                        if (m_ls_Acrit > 0)
                            PerimeterCalculation.SetUiPerimeter("ucrit", m_ls_Acrit, false);
                        else
                            PerimeterCalculation.SetUiPerimeter("ucrit", 1.0 * d, false);
                        break;
                }
            }
        }

        /// <summary>
        /// Cuts the column lengths down to a1 and b1 and rebuilds the model. A blade column is
        /// flagged when a length was cut or the perimeter check is negative. Case 1 with a 1200, b
        /// 300 and m_dm_crit 200 gives b1 300 and a1 = min(600, 900, 1200) = 600, so
        /// aIsBladeColumn.
        /// </summary>
        virtual public bool CheckIsBladeColumn()
        {
            m_dm_crit = d - hA_PenetrationDepth;
            double dummyTest;

            switch (GeoCase)
                {
                    case 1:
                        if (this.a >= this.b)
                        {
                            double minXRC_1d = System.Math.Min(this.b, 3 * m_dm_crit);
                            this.b1 = System.Math.Min(minXRC_1d, this.b);
                            double minYRC_2d2d_XRC = System.Math.Min(2 * this.b, 6 * m_dm_crit - this.b1);
                            this.a1 = System.Math.Min(minYRC_2d2d_XRC, this.a);

                            double umfang_check = 12 * m_dm_crit - 2 * (a1 + b1);
                            aIsBladeColumn = Math.Abs(this.a - this.a1) > 0.01;
                            bIsBladeColumn = Math.Abs(this.b - this.b1) > 0.01;
                            IsBladeColumn = aIsBladeColumn | bIsBladeColumn | (umfang_check < 0);

                            CreateGeometryModel();

                            return IsBladeColumn;
                        }
                        else
                        {
                            double minXRC_1d = System.Math.Min(this.a, 3 * m_dm_crit);
                            this.a1 = System.Math.Min(minXRC_1d, this.a);
                            double minYRC_2d2d_XRC = System.Math.Min(2 * this.a, 6 * m_dm_crit - this.a1);
                            this.b1 = System.Math.Min(minYRC_2d2d_XRC, this.b);

                            double umfang_check = 12 * m_dm_crit - 2 * (a1 + b1);
                            aIsBladeColumn = Math.Abs(this.a - this.a1) > 0.01;
                            bIsBladeColumn = Math.Abs(this.b - this.b1) > 0.01;
                            IsBladeColumn = aIsBladeColumn | bIsBladeColumn | (umfang_check < 0);

                            CreateGeometryModel();

                            return IsBladeColumn;
                        }
                    case 2:
                        dummyTest = System.Math.Min(this.b, 3 * m_dm_crit);
                        this.b1 = System.Math.Min(dummyTest, this.b);
                        double dummy1 = System.Math.Min(2 * this.b, 6 * m_dm_crit - this.b1);
                        this.a1 = System.Math.Min(dummy1, this.a);

                        // Edge cases check against 11·m_dm_crit, then restore the full length
                        // along the edge, so only the other length can stay cut.
                        double umfangcheck = 11 * m_dm_crit - 2 * (a1 + b1);
                        this.b1 = b;
                        aIsBladeColumn = Math.Abs(this.a - this.a1) > 0.01;
                        bIsBladeColumn = false;
                        IsBladeColumn = aIsBladeColumn | bIsBladeColumn | (umfangcheck < 0);

                        CreateGeometryModel();

                        return IsBladeColumn;
                    case 9:
                        dummy1 = System.Math.Min(this.a, 3 * m_dm_crit);
                        this.a1 = System.Math.Min(dummy1, this.a);
                        dummyTest = System.Math.Min(2 * this.a, 6 * m_dm_crit - this.a1);
                        this.b1 = System.Math.Min(dummyTest, this.b);

                        umfangcheck = 11 * m_dm_crit - 2 * (a1 + b1);
                        this.b1 = b;
                        aIsBladeColumn = Math.Abs(this.a - this.a1) > 0.01;
                        bIsBladeColumn = false;
                        IsBladeColumn = aIsBladeColumn | bIsBladeColumn | (umfangcheck < 0);

                        CreateGeometryModel();

                        return IsBladeColumn;
                    case 3:
                        dummy1 = System.Math.Min(this.a, 3 * m_dm_crit);
                        this.a1 = System.Math.Min(dummy1, this.a);
                        double dummy2 = System.Math.Min(2 * this.a, 6 * m_dm_crit - this.a1);
                        this.b1 = System.Math.Min(dummy2, this.b);

                        umfangcheck = 11 * m_dm_crit - 2 * (a1 + b1);
                        this.a1 = a;
                        aIsBladeColumn = false;
                        bIsBladeColumn = Math.Abs(this.b - this.b1) > 0.01;
                        IsBladeColumn = aIsBladeColumn | bIsBladeColumn | (umfangcheck < 0);

                        CreateGeometryModel();

                        return IsBladeColumn;
                    case 10:
                        if (this.a >= this.b)
                        {
                            this.b1 = this.b;
                            double temp0 = System.Math.Min(2 * this.b, 6 * m_dm_crit - this.b1);
                            this.a1 = System.Math.Min(temp0, this.a);
                            // The oval's long length never ends up below the short one.
                            if (this.a1 < this.b)
                            {
                                this.a1 = this.b;
                            }

                            umfangcheck = 12 * m_dm_crit - (this.b1 * Math.PI + 2 * (this.a1 - this.b1));
                        }
                        else
                        {
                            this.a1 = this.a;
                            double minYRC_2d2d_XRC = System.Math.Min(2 * this.a, 6 * m_dm_crit - this.a1);
                            this.b1 = System.Math.Min(minYRC_2d2d_XRC, this.b);

                            if (this.b1 < this.a)
                            {
                                this.b1 = this.a;
                            }

                            umfangcheck = 12 * m_dm_crit - (this.a1 * Math.PI + 2 * (this.b1 - this.a1));
                        }
                        aIsBladeColumn = Math.Abs(this.a - this.a1) > 0.01;
                        bIsBladeColumn = Math.Abs(this.b - this.b1) > 0.01;
                        IsBladeColumn = aIsBladeColumn | bIsBladeColumn | (umfangcheck < 0);

                        CreateGeometryModel();

                        return IsBladeColumn;

                    // Other cases keep the full lengths and set no blade flags.
                    default:
                        aIsBladeColumn = false;
                        bIsBladeColumn = false;
                        IsBladeColumn = false;
                        a1 = a;
                        b1 = b;

                        CreateGeometryModel();

                        return false;
                }
        }

        /// <summary>
        /// Face perimeter lost to openings: builds the current perimeter at a distance of 0.0001
        /// and takes gross minus net. Without openings, or while writing back, it stays 0.
        /// </summary>
        virtual protected void Get_du0_holes()
        {
            m_du0 = 0.0;
            if (Openings.Count > 0 && this.IsDataWritingBack == false)
            {
                string perimeterID = m_PerimeterID;
                double tempLength = 0.0001;

                switch (GeoCase)
                {
                    case 1:
                        PerimeterCalculation.SetUiPerimeter(perimeterID, tempLength, unitCase: 1);
                        break;
                    case 2:
                    case 3:
                    case 4:
                        PerimeterCalculation.SetUiPerimeter(perimeterID, tempLength, unitCase: 1);
                        break;
                    case 5:
                    case 6:
                    case 7:
                        PerimeterCalculation.SetUiPerimeter(perimeterID, tempLength, unitCase: 5);
                        break;
                    case 8:
                        // Case 8 measures with b set to a and restores b afterwards.
                        double bxhelp = b;
                        b = a;
                        PerimeterCalculation.SetUiPerimeter(perimeterID, tempLength, unitCase: 1);
                        b = bxhelp;
                        break;
                    case 9:
                        PerimeterCalculation.SetUiPerimeter(perimeterID, tempLength, unitCase: 1);
                        break;
                    case 10:
                        PerimeterCalculation.SetUiPerimeter(perimeterID, tempLength, unitCase: 10);
                        break;
                }
                m_du0 = PerimeterService[perimeterID].Gross[Linear.mm] - PerimeterService[perimeterID].Net[Linear.mm];
            }
        }

        /// <summary>
        /// Runs the ls search on the "tmp" perimeter. It then scales the minimum by 2·m_dm_crit/ls
        /// and sets m_ucrit to the perimeter at ls.
        /// </summary>
        private void Get_VRdc_acrit()
        {
            string buffm_PerimeterID = m_PerimeterID;

            // zur Vorsicht ihre IDs ändern, damit es keine Überlappungen gibt

            this.m_PerimeterID = "tmp";

            if (SlabType == EnumDictionary.SlabTyp.SingleFoundation)
            {
                if (IsSigma0Auto)
                {
                    m_SIGMA_0 = 0;
                    double temp_m_SIGMA_0 = m_SIGMA_0;
                    // Auto sigma0 iterates σ = (VRdc + Acrit·σ·β)/(lx·ly)/β from 0 until the
                    // change is below 0.000001. Once VRdc and Acrit settle, this is σ =
                    // VRdc/(β·(lx·ly − Acrit)). Every pass reruns the full ls search.
                    do
                    {
                        temp_m_SIGMA_0 = m_SIGMA_0;
                        Calculation_VRdc_acrit();
                        m_SIGMA_0 = (m_VRdc_1_1 + m_Acrit * m_SIGMA_0 * BetaFactor) / (m_lx * m_ly) / BetaFactor;
                    }
                    while (Math.Abs(m_SIGMA_0 - temp_m_SIGMA_0) >= 0.000001);

                    // Auto mode keeps the load share outside the section: Acrit 1,000,000 of
                    // 24,000,000 leaves 95.8 percent.
                    m_VEd_BetaFak_VRdcs = m_VEdInput * (1 - m_Acrit_VRd_sy / (m_lx * m_ly)) * BetaFactor;
                }
                else
                {
                    Calculation_VRdc_acrit();
                    m_VEd_BetaFak_VRdcs = (m_VEdInput - m_Acrit * m_SIGMA_0) * BetaFactor;
                }
                // Scales the minimum by the same 2·m_dm_crit/ls as the resistance.
                this.m_min_vRd_ct_m_crit = this.m_min_vRd_ct_m_crit * 2.0 * this.m_dm_crit / this.m_ls_Acrit;
                m_ucrit = m_ucrit_ls_Acrit;
            }
            else
            {
                Calculation_VRdc_acrit();
                m_VEd_BetaFak_VRdcs = (m_VEdInput - m_Acrit * m_SIGMA_0) * BetaFactor;
                this.m_min_vRd_ct_m_crit = this.m_min_vRd_ct_m_crit * 2.0 * this.m_dm_crit / this.m_ls_Acrit;
                m_ucrit = m_ucrit_ls_Acrit;
            }

            m_PerimeterID = buffm_PerimeterID;
        }

        /// <summary>
        /// Area inside a section at distance lw around the column. Case 1 with a 400, b 300 and lw
        /// 400 gives 120,000 + 560,000 + 502,655 = 1,182,655. Case 11 gives 0.
        /// </summary>
        virtual protected double GetAcrit(double lw_crit)
        {
            double Acrit = 0;
            double GetAcritHelp;

            InnerPerimeterType_Acrit = PerimeterType;
            switch (GeoCase)
            {
                case 1:
                    Acrit = this.a * this.b + 2 * lw_crit * (this.a + this.b) + Math.PI * Math.Pow(lw_crit, 2);
                    break;
                case 2:
                    Acrit = this.a * this.b + lw_crit * (this.a + 2 * this.b) + this.e * (this.a + 2 * lw_crit) + Math.PI * Math.Pow(lw_crit, 2) / 2;
                    GetAcritHelp = this.a * this.b + 2 * lw_crit * (this.a + this.b) + Math.PI * Math.Pow(lw_crit, 2);

                    // Edge and corner cases keep the smaller of the edge-bounded area and the
                    // full-ring area.
                    if (GetAcritHelp < Acrit)
                    {
                        Acrit = GetAcritHelp;
                        this.InnerPerimeterType_Acrit = EnumDictionary.PerimeterType.Full;
                    }
                    break;
                case 3:
                    Acrit = this.a * this.b + lw_crit * (2 * this.a + this.b) + this.c * (this.b + 2 * lw_crit) + Math.PI * Math.Pow(lw_crit, 2) / 2;
                    GetAcritHelp = this.a * this.b + 2 * lw_crit * (this.a + this.b) + Math.PI * Math.Pow(lw_crit, 2);

                    if (GetAcritHelp < Acrit)
                    {
                        Acrit = GetAcritHelp;
                        this.InnerPerimeterType_Acrit = EnumDictionary.PerimeterType.Full;
                    }
                    break;
                case 4:
                    Acrit = a * this.b + lw_crit * (this.a + this.b + this.c + this.e) + this.e * (this.a + this.c) + this.c * this.b + Math.PI * Math.Pow(lw_crit, 2) / 4.0;
                    GetAcritHelp = this.a * b + 2 * lw_crit * (a + b) + Math.PI * Math.Pow(lw_crit, 2);

                    if (GetAcritHelp < Acrit)
                    {
                        Acrit = GetAcritHelp;
                        this.InnerPerimeterType_Acrit = EnumDictionary.PerimeterType.Full;
                    }

                    break;
                case 5:
                    Acrit = Math.PI * Math.Pow(this.a / 2.0 + lw_crit, 2);
                    break;
                case 6:
                    Acrit = Math.PI * Math.Pow(this.a / 2.0 + lw_crit, 2) / 2.0 + (this.a + 2 * lw_crit) * (this.a / 2.0 + this.e);
                    GetAcritHelp = Math.PI * Math.Pow(this.a / 2.0 + lw_crit, 2);

                    if (GetAcritHelp < Acrit)
                    {
                        Acrit = GetAcritHelp;
                        this.InnerPerimeterType_Acrit = EnumDictionary.PerimeterType.Full;
                    }

                    break;
                case 7:
                    Acrit = Math.PI * Math.Pow(this.a / 2.0 + lw_crit, 2) / 4.0 + (lw_crit + this.a / 2.0) * (this.a + this.c + this.e) + (this.c + this.a / 2.0) * (this.e + this.a / 2.0);
                    GetAcritHelp = Math.PI * Math.Pow(this.a / 2.0 + lw_crit, 2);

                    if (GetAcritHelp < Acrit)
                    {
                        Acrit = GetAcritHelp;
                        this.InnerPerimeterType_Acrit = EnumDictionary.PerimeterType.Full;
                    }

                    break;
                case 8:
                    Acrit = this.a * this.a + 2 * this.a * lw_crit + Math.PI * Math.Pow(lw_crit, 2) / 4.0;
                    break;
                case 9:
                    Acrit = this.a * this.b + lw_crit * (this.a + 2 * this.b) + Math.PI * Math.Pow(lw_crit, 2) / 2;
                    break;
                case 10:
                    if (this.a >= this.b)
                    {
                        Acrit = Math.PI * Math.Pow(this.b / 2.0 + lw_crit, 2) + (this.a - this.b) * (this.b + 2 * lw_crit);
                    }
                    else
                    {
                        Acrit = Math.PI * Math.Pow(this.a / 2.0 + lw_crit, 2) + (this.b - this.a) * (this.a + 2 * lw_crit);
                    }

                    break;
            }

            return Acrit;
        }

        /// <summary>
        /// Returns true as soon as one condition calls for elements: slab load above vRd_ct, soil
        /// load above VRdc, load plus soil above VRdmax, any dynamic ratio, or a non-ETAD
        /// VEdInput·β above VRd_max_u0. If all pass, it returns DIN4149.
        /// </summary>
        protected bool IsShearReinforcementNecessary()
        {
            if ((this.SlabType == EnumDictionary.SlabTyp.BottomPlate ||
                 this.SlabType == EnumDictionary.SlabTyp.SingleFoundation) ||
                !(m_vEdcrit_m > m_vRd_ct_m_crit))
            {
                if ((this.SlabType != EnumDictionary.SlabTyp.BottomPlate &&
                     this.SlabType != EnumDictionary.SlabTyp.SingleFoundation) ||
                    !((m_VEd_BetaFak > VRdc)))
                {
                    if (!((m_VEd_BetaFak +
                           (m_SIGMA_0_RedFactor * m_Acrit * m_SIGMA_0 * BetaFactor) > VRdmax)))
                    {
                        if (!(m_VEddynMax_Vrdct > 0.0001))
                        {
                            if (!((DesignCode != "ETAD") && (m_VEdInput * BetaFactor) > m_VRd_max_u0))
                            {
                                return DIN4149;
                            }
                        }
                    }
                }
            }

            return true;
        }

        virtual protected void SetConcreteValues()
        {
            const string fckPat = "C *(\\d{2}) *\\/ *(\\d{2})";

            var m = System.Text.RegularExpressions.Regex.Match(this.m_Concrete, fckPat);
            this.fck = Convert.ToDouble(m.Groups[1].Value);

            double red_High = 1.0;
            // From fck 55, red_High = 1/(1.1 − fck/500), so fck 60 gives 1.0204. Under "ETA", fcd
            // = 60/(1.5·1.0204) = 39.2; other codes use 0.85·fck, so fck 30 gives 17.
            if (this.fck >= 55.0)
            {
                red_High = 1.0 / (1.1 - this.fck / 500.0);
            }

            if (DesignCode == "ETA")
            {
                this.fcd = 1.0 * this.fck / (m_GAMMA_C * red_High);
            }
            else
            {
                this.fcd = 0.85 * this.fck / (m_GAMMA_C * red_High);
            }
        }

        /// <summary>
        /// Compares β·VEdInput with the same limits as VRdmax. The slab form rescales vRd_ct by
        /// m_CRdc_VRdMax/m_CRdc_ucrit.
        /// </summary>
        virtual protected bool IsVEdGreaterVRdmax()
        {
            double V_Ed_max = 0;

            switch (this.SlabType)
            {
                case EnumDictionary.SlabTyp.CastInSituSlab:
                case EnumDictionary.SlabTyp.PrefabricatedSlab:
                    V_Ed_max = this.m_VRdMaxPreFactor * (m_vRd_ct_m_crit / this.m_CRdc_ucrit * this.m_CRdc_VRdMax * this.m_ucrit);
                    break;
                case EnumDictionary.SlabTyp.SingleFoundation:
                    if (IsSigma0Auto)
                    {
                        V_Ed_max = this.m_VRdMaxPreFactor * VRdc_HDBZ / (1.0 - this.m_Acrit / (this.m_lx * this.m_ly));
                    }
                    else
                    {
                        V_Ed_max = this.m_VRdMaxPreFactor * VRdc_HDBZ + (this.m_Acrit * this.m_SIGMA_0 * this.BetaFactor);
                    }
                    break;
                case EnumDictionary.SlabTyp.BottomPlate:
                    if (!IsSoilPressureIterative)
                    {
                        V_Ed_max = this.m_VRdMaxPreFactor * VRdc_HDBZ + this.m_SIGMA_0_RedFactor * this.m_Acrit * this.m_SIGMA_0 * this.BetaFactor;
                    }
                    else
                    {
                        V_Ed_max = this.m_VRdMaxPreFactor * VRdc_HDBZ + (this.m_Acrit * this.m_SIGMA_0 * this.BetaFactor);
                    }
                    break;
            }

            return (this.BetaFactor * this.m_VEdInput > V_Ed_max);
        }

        /// <summary>
        /// Finds by bisection the smallest roh_crit up to max_roh at which VEd meets VRdmax,
        /// rounded up to two places. If max_roh already fails, m_erf_roh stays -1.
        /// </summary>
        private void Calculation_RohVRdmax()
        {
            double temp_roh = roh_crit;
            double min_vRd_ct_m_crit = m_min_vRd_ct_Factor / m_GAMMA_C * Math.Pow(m_kappa, 1.5) * Math.Sqrt(fck) * m_dm_crit;

            m_erf_roh = -1;
            roh_crit = Math.Round(max_roh, 2);

            // The parameter roh hides the property. Each trial resets VEd and the minimum, because
            // Calculation_VRdc deducts from m_VEd and Get_VRdc_acrit scales the minimum in place.
            Func<double, bool> VEd_temp_ = roh =>
            {
                m_min_vRd_ct_m_crit = min_vRd_ct_m_crit;

                VEd = this.m_VEdInput;
                m_vRd_ct_m_crit = this.m_CRdc_ucrit * m_kappa * Math.Pow(roh * this.fck, 1.0 / 3.0) * this.m_dm_crit;
                m_vRd_ct_m_crit = System.Math.Max(m_vRd_ct_m_crit, m_min_vRd_ct_m_crit);

                m_vRd_ct_m_a = this.m_CRdc_a * this.m_kappa_a * Math.Pow(roh * fck, 1.0 / 3.0) * this.d;
                m_vRd_ct_m_a = System.Math.Max(this.m_vRd_ct_m_a, this.m_min_vRd_ct_m_a);

                m_vRd_ct_m = m_vRd_ct_m_crit;

                Calculation_VRdc();
                return (!IsVEdGreaterVRdmax());
            };

            if (VEd_temp_.Invoke(roh_crit))
            {
                double roh_old = 0.0;

                double roh_new = roh_crit;

                // Starts from [0, max]; with max 2 it tries 1. A pass moves the upper end to 1 and
                // tries 0.5; a fail moves the lower end and tries 1.5. It stops when the ends are
                // within 0.0001.
                roh_crit = (roh_new - roh_old) / 2 + roh_old;

                while (Math.Abs(roh_new - roh_old) > 0.0001)
                {
                    if (VEd_temp_.Invoke(roh_crit))
                    {
                        roh_new = roh_crit;
                        roh_crit = roh_crit - (roh_crit - roh_old) / 2;
                    }
                    else
                    {
                        roh_old = roh_crit;

                        roh_crit = (roh_new - roh_crit) / 2 + roh_crit;
                    }
                }
                m_erf_roh = MathPlus.RoundUp(roh_crit, 2);
            }

            roh_crit = temp_roh;
            // This last trial rewrites m_VEd, the resistances and VRdc for the original roh_crit.
            VEd_temp_.Invoke(roh_crit);
        }

        /// <summary>
        /// Collects the end points of LineList only and adds the slab corner for free corners in
        /// cases 4 and 7. It then drops duplicate points and returns the polygon area; no lines
        /// gives 0.
        /// </summary>
        private double GetPolygonArea(IPerimeterLineArcs sections)
        {
            List<PointD> ds = new List<PointD>();
            foreach (IPerimeterLine line in sections.LineList)
            {
                ds.Add(line.StartPoint);
                ds.Add(line.EndPoint);
            }

            // Randstützen
            switch (GeoCase)
            {
                case 4:
                    if (this.IsEdgeUp)
                    {
                        if (this.IsEdgeLeft)
                        {
                            ds.Add(new PointD(-(a / 2 + c), b / 2 + e));
                        }
                        else if (this.IsEdgeRight)
                        {
                            ds.Add(new PointD(a / 2 + c, b / 2 + e));
                        }
                    }
                    if (this.IsEdgeDown)
                    {
                        if (this.IsEdgeLeft)
                        {
                            ds.Add(new PointD(-(a / 2 + c), -(b / 2 + e)));
                        }
                        else if (this.IsEdgeRight)
                        {
                            ds.Add(new PointD(a / 2 + c, -(b / 2 + e)));
                        }
                    }
                    break;
                case 7:
                    if (this.IsEdgeUp)
                    {
                        if (this.IsEdgeLeft)
                        {
                            ds.Add(new PointD(-(a / 2 + c), a / 2 + e));
                        }
                        else if (this.IsEdgeRight)
                        {
                            ds.Add(new PointD(a / 2 + c, a / 2 + e));
                        }
                    }
                    if (this.IsEdgeDown)
                    {
                        if (this.IsEdgeLeft)
                        {
                            ds.Add(new PointD(-(a / 2 + c), -(a / 2 + e)));
                        }
                        else if (this.IsEdgeRight)
                        {
                            ds.Add(new PointD(a / 2 + c, -(a / 2 + e)));
                        }
                    }
                    break;
            }

            if (ds.Count == 0) return 0;
            Geo.PolygonClearIdenticalPoints(ds);
            return Geo.GetPolygonArea(ds);
        }

        /// <summary>
        /// A single foundation whose erf_ls exceeds m_maxls drops ua before FindArrangement. On
        /// success, Get_vorhua measures ua for the arrangement found.
        /// </summary>
        protected bool Calculation_Arrangement()
        {
            if (SlabType == EnumDictionary.SlabTyp.SingleFoundation && m_erf_ls > m_maxls + 0.01)
            {
                m_IsUaRequired = false;

                // wenn erf_ls größer als max_ls wird, wird der Umfang nicht mehr erkannt: vorhandenen Umfang ua entfernen
                SOLRITO.Contracts.IPerimeter tmpPerimeterUa = this.perimeterService.PerimeterList.Where(n => n.ID == "ua").FirstOrDefault();
                if (tmpPerimeterUa != null)
                    this.perimeterService.PerimeterList.Remove(tmpPerimeterUa);
            }

            if (FindArrangement())
            {
                Get_vorhua();
                return true;
            }

            return false;
        }

        /// <summary>
        /// Keeps m_VEd unchanged across the search. In auto mode sigma0 is replaced during it by
        /// VEdInput/(lx·ly), for example 1,200,000/24,000,000 = 0.05.
        /// </summary>
        protected bool Get_erfls()
        {
            double VEd = m_VEd;
            bool back;
            if (SlabType == EnumDictionary.SlabTyp.SingleFoundation)
            {
                if (IsSigma0Auto)
                {
                    double Sigma0 = m_SIGMA_0;
                    m_SIGMA_0 = m_VEdInput / (m_lx * m_ly);
                    back = Calculation_erfls();
                    m_SIGMA_0 = Sigma0;
                }
                else
                {
                    back = Calculation_erfls();
                }
            }
            else
            {
                back = Calculation_erfls();
            }
            m_VEd = VEd;

            return back;
        }

        /// <summary>
        /// For soil types VEd_out is VEdInput minus σ·A_lsw. When that term is divided by BETA_red,
        /// which equals BetaFactor, the caller's β·VEd_out leaves the soil term unfactored. With
        /// 1000, σ·A_lsw 200 and β 1.1: 818.2 × 1.1 = 900, against 800 × 1.1 = 880 without the
        /// division.
        /// </summary>
        private void Calculation_VRdc_a()
        {
            // eigentlich muss beta_red berechnet werden (siehe DIN1045-1 büchlein 525 S.166)
            m_BETA_red = BetaFactor;
            m_VRdc_a = m_vRd_ct_m_a * m_ua;
            m_VEd_out = m_VEdInput;

            if (this.SlabType == EnumDictionary.SlabTyp.BottomPlate)
            {
                if (UseBottomPlateWithBETA_red)
                {
                    m_VEd_out = m_VEdInput - m_SIGMA_0 * m_Acrit_lsw;
                }
                else
                {
                    m_VEd_out = m_VEdInput - m_SIGMA_0 * m_Acrit_lsw / m_BETA_red;
                }
            }
            else if (this.SlabType == EnumDictionary.SlabTyp.SingleFoundation)
            {
                if (IsSigma0Auto)
                {
                    m_VEd_out = m_VEdInput - m_SIGMA_0 * m_Acrit_lsw;
                }
                else
                {
                    m_VEd_out = m_VEdInput - m_SIGMA_0 * m_Acrit_lsw / m_BETA_red;
                }
            }
        }

        /// <summary>
        /// Builds the model for GeoCase, taking edge distances from e and c and directions from the
        /// edge flags. It copies d and the blade flags, adds every opening, and wraps the result in
        /// a new PerimeterModel_ua.
        /// </summary>
        protected void CreateGeometryModel()
        {
            switch (GeoCase)
            {
                case 1:
                    this.PerimeterModel = new RectangleModel(a, b)
                    {
                        DesignCode = this.DesignCode,
                        EdgeType = EEdgeType.None,
                        x1 = this.a1,
                        y1 = this.b1
                    };
                    break;
                case 2:
                    this.PerimeterModel = new RectangleModel(a, b)
                    {
                        DesignCode = DesignCode,
                        EdgeType = EEdgeType.Edge,
                        x1 = a1,
                        y1 = b1,
                        EdgeX = new EdgeModel() { r = e, Angle = e_AngleDEG }
                    };
                    if (!IsEdgeUp)
                    {
                        this.PerimeterModel.EdgeX.Direction = EMathDirection.Negative;
                    }
                    else
                    {
                        this.PerimeterModel.EdgeX.Direction = EMathDirection.Positive;
                    }
                    break;
                case 3:
                    this.PerimeterModel = new RectangleModel(a, b)
                    {
                        DesignCode = DesignCode,
                        EdgeType = EEdgeType.Edge,
                        x1 = a1,
                        y1 = b1,
                        EdgeY = new EdgeModel() { r = c, Angle = c_AngleDEG }
                    };
                    if (!IsEdgeRight)
                    {
                        this.PerimeterModel.EdgeY.Direction = EMathDirection.Negative;
                    }
                    else
                    {
                        this.PerimeterModel.EdgeY.Direction = EMathDirection.Positive;
                    }
                    break;
                case 4:
                    this.PerimeterModel = new RectangleModel(a, b)
                    {
                        DesignCode = DesignCode,
                        EdgeType = EEdgeType.Corner,
                        x1 = a1,
                        y1 = b1,
                        EdgeX = new EdgeModel() { r = e, Angle = e_AngleDEG },
                        EdgeY = new EdgeModel() { r = c, Angle = c_AngleDEG }
                    };
                    if (!IsEdgeUp)
                    {
                        this.PerimeterModel.EdgeX.Direction = EMathDirection.Negative;
                    }
                    else
                    {
                        this.PerimeterModel.EdgeX.Direction = EMathDirection.Positive;
                    }
                    if (!IsEdgeRight)
                    {
                        this.PerimeterModel.EdgeY.Direction = EMathDirection.Negative;
                    }
                    else
                    {
                        this.PerimeterModel.EdgeY.Direction = EMathDirection.Positive;
                    }
                    break;
                case 5:
                this.PerimeterModel = new CircleModel(a)
                {
                    DesignCode = DesignCode,
                    EdgeType = EEdgeType.None
                };
                    break;
                case 6:
                    this.PerimeterModel = new CircleModel(a)
                    {
                        DesignCode = DesignCode,
                        EdgeType = EEdgeType.Edge,
                        EdgeX = new EdgeModel() { r = e, Angle = e_AngleDEG }
                    };
                    if (!IsEdgeUp)
                    {
                        this.PerimeterModel.EdgeX.Direction = EMathDirection.Negative;
                    }
                    else
                    {
                        this.PerimeterModel.EdgeX.Direction = EMathDirection.Positive;
                    }
                    break;
                case 7:
                    this.PerimeterModel = new CircleModel(a)
                    {
                        DesignCode = DesignCode,
                        EdgeType = EEdgeType.Corner,
                        EdgeX = new EdgeModel() { r = e, Angle = e_AngleDEG },
                        EdgeY = new EdgeModel() { r = c, Angle = c_AngleDEG }
                    };
                    if (!IsEdgeUp)
                    {
                        this.PerimeterModel.EdgeX.Direction = EMathDirection.Negative;
                    }
                    else
                    {
                        this.PerimeterModel.EdgeX.Direction = EMathDirection.Positive;
                    }
                    if (!IsEdgeRight)
                    {
                        this.PerimeterModel.EdgeY.Direction = EMathDirection.Negative;
                    }
                    else
                    {
                        this.PerimeterModel.EdgeY.Direction = EMathDirection.Positive;
                    }
                    break;
                case 8:
                    this.PerimeterModel = new InternalCornerModel(a, b)
                    {
                        DesignCode = DesignCode,
                        EdgeType = EEdgeType.Corner,
                        EdgeX = new EdgeModel() { r = 0, Angle = 0 },
                        EdgeY = new EdgeModel() { r = 0, Angle = 0 }
                    };
                    if (!IsEdgeUp)
                    {
                        this.PerimeterModel.EdgeX.Direction = EMathDirection.Negative;
                    }
                    else
                    {
                        this.PerimeterModel.EdgeX.Direction = EMathDirection.Positive;
                    }
                    if (!IsEdgeRight)
                    {
                        this.PerimeterModel.EdgeY.Direction = EMathDirection.Negative;
                    }
                    else
                    {
                        this.PerimeterModel.EdgeY.Direction = EMathDirection.Positive;
                    }
                    break;
                case 9:
                    // Wall end: the model takes b, then a, with a1 as the reduced thickness.
                    this.PerimeterModel = new WallendModel(b, a)
                    {
                        DesignCode = DesignCode,
                        ReducedWallthickness = a1,
                        EdgeType = EEdgeType.Edge,
                        EdgeX = new EdgeModel() { r = 0, Angle = 0 }
                    };
                    if (!IsEdgeUp)
                    {
                        this.PerimeterModel.EdgeX.Direction = EMathDirection.Negative;
                    }
                    else
                    {
                        this.PerimeterModel.EdgeX.Direction = EMathDirection.Positive;
                    }
                    break;
                case 10:
                    this.PerimeterModel = new OvalModel(a, b)
                    {
                        DesignCode = DesignCode,
                        EdgeType = EEdgeType.None,
                        x1 = a1,
                        y1 = b1
                    };
                    break;
            }

            ((PerimeterBaseModel)this.PerimeterModel).dm = d;

            ((PerimeterBaseModel)this.PerimeterModel).IsBladeColumn = IsBladeColumn;
            ((PerimeterBaseModel)this.PerimeterModel).aIsBladeColumn = aIsBladeColumn;
            ((PerimeterBaseModel)this.PerimeterModel).bIsBladeColumn = bIsBladeColumn;

            // Openings are copied in mm as center, dx and dy.
            if(Openings.Count > 0)
            {
                for(int i = 0; i < Openings.Count; i++)
                {
                    OpeningModel openingModel = new OpeningModel()
                    {
                        Center = new Vector2D(Openings[i].get_xs(Linear.mm), Openings[i].get_ys(Linear.mm)),
                        dx = Openings[i].get_dx(Linear.mm),
                        dy = Openings[i].get_dy(Linear.mm)
                    };

                    this.PerimeterModel.Openings.Add(openingModel);
                }
            }

            // The ua wrapper is recreated so that it follows the new model.
            this.PerimeterModel_ua = new PerimeterModel_HDBZ_ua(this.PerimeterModel);
        }

        /// <summary>
        /// Resets the results and sets the perimeter types, reduced geometry and kappa. It then
        /// runs the sigma0 and ratio checks, and any failing check ends Init with false. After
        /// Refresh and the shape check come the foundation distances, fctk_005, the capped ratios,
        /// the minimum resistance, u0 and ucrit.
        /// </summary>
        protected virtual bool Init()
        {
            IsOk = false;
            ErrorID = 0;
            IsSwitchToHDB = false;

            // A kept arrangement is reused by Calculation_erfls_With_GivenArrangement.
            if(!IsSafeArrangement)
                m_Arrangement = null;

            switch (GeoCase)
            {
                case 1:
                case 5:
                case 10:
                    PerimeterType = EnumDictionary.PerimeterType.Full;
                    break;
                case 2:
                case 3:
                case 6:
                    PerimeterType = EnumDictionary.PerimeterType.Free_Side;
                    break;
                case 4:
                case 7:
                    PerimeterType = EnumDictionary.PerimeterType.Free_Corner;
                    break;
                case 8:
                    PerimeterType = EnumDictionary.PerimeterType.Inner_Corner_1a;
                    break;
                case 9:
                    PerimeterType = EnumDictionary.PerimeterType.Free_Wall_1a; // "Freirand an der Wand (Geometry 3 -> case 9)"
                    break;
            }

            InnerPerimeterType = PerimeterType;
            CheckIsBladeColumn();
            ColumnArea = Calculation_ColumnArea();
            // Must follow CheckIsBladeColumn, which sets m_dm_crit.
            m_kappa = Math.Min(1 + Math.Sqrt(200 / m_dm_crit), 2.0);
            m_fyd = fyk / m_GAMMA_S;

            // roh_crit starts uncapped so that RohGreaterMaxRoh can reject it; the caps are
            // applied further down.
            roh_crit = roh;
            if (!IsSIGMALowerLimitOK())
            {
                return false;
            }

            if (!IsSIGMAUpperLimitOK())
            {
                return false;
            }

            if (!RohGreaterEqualMinRoh_NA9_3_1_1())
            {
                return false;
            }

            if (!RohGreaterEqualMinRoh_MinMoments())
            {
                return false;
            }

            if (!RohGreaterMaxRoh())
            {
                return false;
            }

            IsVRdmaxOK = true;

            m_vRdc_HDBZ_m2 = 0;

            m_ax = -1;
            m_VEd_AA = 0.0;
            m_VRdc_AA = 0.0;
            m_VEd_AA_DIV_VRdc_AA = 0.0;
            m_SIGMA_0_RedFactor = 1.0;
            m_ua_HDB = 0.0;
            m_erf_ls = 0.0;
            m_A0 = 0.0;
            m_ucrit_ls_Acrit = 0.0;

            HdbzName = string.Empty;

            m_dA = 0;
            m_allowable_dA.Clear();
            m_IsUaRequired = true;
            m_Is_As_necessary = true;
            DecisiveReinforcement = EDecisiveCalculation.Reinforcement;

            n1 = 0;
            n2 = 0;
            VRdmax = 0.0;
            VRdc_HDBZ = 0.0;
            VRdc = 0.0;
            VRdcs = 0.0;
            VRdcs_total = 0.0;
            u05d = 0.0;
            AswMin10d_req = 0.0;
            AswMin10d_prov = 0.0;

            l_bar_x = 0.0;
            l_bar_y = 0.0;
            l_bar_x_Formula = string.Empty;
            l_bar_y_Formula = string.Empty;

            l_bar_x_Slablength = 0.0;
            l_bar_y_Slablength = 0.0;
            l_bar_x_Slablength_Formula = string.Empty;
            l_bar_y_Slablength_Formula = string.Empty;
            // Refresh sees the blade state that CheckIsBladeColumn already set above.
            this.Refresh();

            if (!IsCurrentPerimeterShapeCorrespondToCurrentGeocase())
            {
                return false;
            }

            // Berechnung erforderliche Einbindetiefe t_erf bei Bodenplatten am Rand mit HDB-Z
            if (this.SlabType == EnumDictionary.SlabTyp.SingleFoundation)
            {
                // Only cases 1, 5 and 10 are handled for single foundations; any other GeoCase
                // throws NotImplementedException here.
                m_ax = (m_lx - a) / 2;
                switch (GeoCase)
                {
                    case 1:
                        m_ax = System.Math.Min(m_ax, (m_ly - b) / 2);
                        break;
                    case 5:
                        m_ax = System.Math.Min(m_ax, (m_ly - a) / 2);
                        break;
                    case 10:
                        m_ax = System.Math.Min(m_ax, (m_ly - b) / 2);
                        break;
                    default:
                        throw new NotImplementedException();
                }

                if ((m_ax / d) <= 2)
                {
                    m_zdf = 0.5;
                }

                m_zcf = 0.8;
                m_maxls = m_ax - m_DistanceFactor_ua * d;
            }
            else if (this.SlabType == EnumDictionary.SlabTyp.BottomPlate)
            {
                if (IsSoilPressureIterative == false)
                {
                    m_SIGMA_0_RedFactor = 0.5;
                }
                m_zcf = 0.8;
            }

            // fck 30 gives 0.21·9.655 = 2.03, rounded to 2.0.
            if (this.fck <= 50)
            {
                this.fctk_005 = Math.Round(0.21 * Math.Pow(this.fck, 2.0 / 3.0), 1);
            }
            else
            {
                this.fctk_005 = Math.Round(1.484 * Math.Log(1 + ((this.fck + 8) / 10)), 1);
            }

            this.m_kappa_crit = Math.Min(2.0, 1.0 + Math.Sqrt(200.0 / this.m_dm_crit));

            // Außerhalb des kritischen Schnittes

            // Kappa für außerhalb des Stützenbereiches nutzen
            m_kappa_a = Math.Min(2.0, 1.0 + Math.Sqrt(200.0 / d));

            // Caps both ratios only after the checks, so a ratio above max_roh is reported before
            // it is reduced.
            roh_crit = Math.Min(max_roh, roh_crit);
            roh = Math.Min(max_roh, roh);

            m_min_vRd_ct_Factor = 0.0525;
            // m_dm_crit 200 and fck 30 give 0.0525/1.5·2^1.5·5.477·200 = 108.4.
            this.m_min_vRd_ct_m_crit = 0.0525 / m_GAMMA_C * Math.Pow(m_kappa, 1.5) * Math.Sqrt(this.fck) * this.m_dm_crit;

            if (this.m_dm_crit >= maxSlabHeight)
            {
                m_min_vRd_ct_Factor = 0.0375;
                this.m_min_vRd_ct_m_crit = (0.0375) / m_GAMMA_C * Math.Pow(m_kappa, 1.5) * Math.Sqrt(this.fck) * this.m_dm_crit;
            }
            else if (m_dm_crit > 600)
            {
                m_min_vRd_ct_Factor = 0.0525 - (0.015 * (m_dm_crit - 600.0) / (200.0));
                this.m_min_vRd_ct_m_crit = (0.0525 - (0.015 * (m_dm_crit - 600.0) / (200.0))) / m_GAMMA_C * Math.Pow(m_kappa, 1.5) * Math.Sqrt(this.fck) * this.m_dm_crit;
            }

            // u0 and ucrit come last because they need the model, a1, b1 and m_dm_crit. Here ucrit
            // is measured at m_dm_crit.
            this.Calculation_u0();
            this.m_ucrit = this.Calculation_u(this.m_dm_crit);

            return true;
        }

        /// <summary>
        /// Measures A_lsw and ua for the existing arrangement at the current erf_ls, like one try
        /// of the search. It then drops ua if it is not required and reports collisions. Does
        /// nothing without elements.
        /// </summary>
        protected void Get_vorhua()
        {
            if (this.Arrangement?.Elements is null || this.Arrangement.Elements.Count == 0)
                return;
            string buffPerimeterID = m_PerimeterID;
            m_PerimeterID = "ua";

            IPerimeterModel pm = this.PerimeterModel;
            this.PerimeterModel = PerimeterModel_ua;

            HDBZPositionForUoutFactory uoutFactory = new HDBZPositionForUoutFactory();

            PerimeterModel_ua.DistanceToUout = 1.3 * d;
            uoutFactory.CreateHDBZPositions(Arrangement, PerimeterModel_ua);
            PerimeterCalculation.SetUiPerimeter(m_PerimeterID, m_erf_ls, false);
            m_Acrit_lsw = GetPolygonArea(PerimeterService[m_PerimeterID].Net);

            PerimeterModel_ua.DistanceToUout = 1.5 * d;
            PerimeterCalculation.SetUiPerimeter(m_PerimeterID, m_erf_ls, false);
            m_ua = PerimeterService[m_PerimeterID].Net[Linear.mm];

            Calculation_VRdc_a();

            m_PerimeterID = buffPerimeterID;
            this.PerimeterModel = pm;

            if (!m_IsUaRequired)
            {
                SOLRITO.Contracts.IPerimeter tmpPerimeterUa = this.perimeterService.PerimeterList.Where(n => n.ID == "ua").FirstOrDefault();
                if (tmpPerimeterUa != null)
                    this.perimeterService.PerimeterList.Remove(tmpPerimeterUa);
            }

            UaHasCollisionsRequest();
        }

        /// <summary>
        /// Candidates come from h ranges that overlap, so list order decides: h 420 lies in 349–451
        /// and 399–551, giving [12, 14] and dA 12. With no match and h above 799, 16 is listed,
        /// m_dA stays 0 and special construction is set. A given AnchorSpecification is flagged
        /// special when h lies outside its range; 11, 13 and 15 get no range check.
        /// </summary>
        protected void SetHdbzName()
        {
            m_dA = 0;

            IsSpecialConstruction = false;

            bool aabg1 = this.h < 351 && this.h > 249;
            bool aabg2 = this.h < 451 && this.h > 349;
            bool aabg3 = this.h < 551 && this.h > 399;
            bool aabg4 = this.h < 801 && this.h > 499;
            bool aabg5 = false;
            bool aabg6 = false;

            if (this.AnchorSpecification == 0)
            {
                if (aabg1)
                    m_allowable_dA.Add(10);
                if (aabg2)
                    m_allowable_dA.Add(12);
                if (aabg3)
                    m_allowable_dA.Add(14);
                if (aabg4)
                    m_allowable_dA.Add(16);
                if (aabg5)
                    m_allowable_dA.Add(20);
                if (aabg6)
                    m_allowable_dA.Add(25);

                if (m_allowable_dA.Count > 0)
                    m_dA = m_allowable_dA[0];
                else
                    if (this.h > 799.0)
                {
                    m_allowable_dA.Add(16);
                    IsSpecialConstruction = true;
                }
            }
            else
            {
                m_dA = this.AnchorSpecification;
                m_allowable_dA.Add(m_dA);

                switch (this.AnchorSpecification)
                {
                    case 11:
                    case 13:
                    case 15:
                        break;

                    case 10:
                        IsSpecialConstruction = !aabg1;
                        break;
                    case 12:
                        IsSpecialConstruction = !aabg2;
                        break;
                    case 14:
                        IsSpecialConstruction = !aabg3;
                        break;
                    case 16:
                        IsSpecialConstruction = !aabg4;
                        break;
                    case 20:
                        IsSpecialConstruction = !aabg5;
                        break;
                    case 25:
                        IsSpecialConstruction = !aabg6;
                        break;
                }
            }

            // Any h above 800 is special, whatever the anchor.
            if (this.h > maxSlabHeight)
            {
                IsSpecialConstruction = true;
            }

            this.SetHdbzName(m_dA);

            this.IsMaxSlabHeightOK();
        }

        /// <summary>
        /// Formats m_dA, h, co and cu into the name, the last three without decimals.
        /// </summary>
        protected void SetHdbzName(int dA)
        {
            m_dA = dA;

            this.HdbzName = string.Format("HDB-Z {0}/{1:0}/{2:0}/{3:0}", m_dA, this.h, this.co, this.cu);
        }

        /// <summary>
        /// Reports a load increase. When a length was cut it is 40 by default, 50 or 35 for cases
        /// 1, 5 and 10 (both lengths cut or one), and 50 for cases 2, 3 and 9. A blade state from
        /// the perimeter check alone, with neither flag set, takes the other branch with the design
        /// code's value.
        /// </summary>
        public void BladeColumnRequest()
        {
            if (aIsBladeColumn | bIsBladeColumn)
            {
                //load_increase_failed
                double load_increase = 40;

                switch (GeoCase)
                {
                    case 1:
                    case 5:
                    case 10:
                        if (aIsBladeColumn & bIsBladeColumn)
                        {
                            load_increase = 50;
                        }
                        else
                        {
                            load_increase = 35;
                        }
                        break;
                    case 2:
                    case 3:
                    case 9:
                        load_increase = 50;
                        break;
                }

                ParameterRequest<YesNoRequest> r = new ParameterRequest<YesNoRequest>("ContinuousPerimeterIsNotPossible", YesNoRequest.No);
                r.Params.Add("LoadIncreaseFactor", load_increase);

                OnRequesting(r);
            }
            else
            {
                //load_increase_successfull
                double load_increase = GetLoadIncrease(GeoCase);

                ParameterRequest<YesNoRequest> r = new ParameterRequest<YesNoRequest>("ContinuousPerimeterIsPossible", YesNoRequest.No);
                r.Params.Add("LoadIncreaseFactor", load_increase);

                OnRequesting(r);
            }
        }

        /// <summary>
        /// Returns 99999999 when no design code is available.
        /// </summary>
        protected double GetLoadIncrease(int geometryCase)
        {
            SellaVia.Common.IDesignCodeService svc = serviceContainer.GetService<SOLRITO.Contracts.IDesignCodeService>();

            if (svc != null && svc.Code != null)
            {
                return ((DesignCode)svc.Code).GetLoadIncrease(geometryCase);
            }
            else
            {
                return 99999999.0;
            }
        }

        /// <summary>
        /// Only soil slabs take part. The threshold is plusfactor (1.5, or 1.4 with DIN4149) times
        /// the larger of the scaled concrete value and the minimum, times ucrit and d, plus the
        /// soil pressure in Acrit. The switch happens when the user answers Yes (the default) to the
        /// request, which also sets the position's elements to HDB.
        /// </summary>
        protected bool SwitchToHDB()
        {
            if (IsDataWritingBack)
                return false;

            double switchLevel;
            double plusfactor = DIN4149 ? 1.4 : 1.5;
            double plusfactor2 = 1.0;
            switch (SlabType)
            {
                case EnumDictionary.SlabTyp.BottomPlate:
                    // ETAD bottom plates scale vRdc1_m2 by 1.2 before comparing it with vmin_m2.
                    if (DesignCode == "ETAD")
                        plusfactor2 = 1.2;

                    // Iterative bottom plates add the full soil reaction; others add only
                    // m_SIGMA_0_RedFactor's share, as in VRdmax.
                    if (IsSoilPressureIterative)
                        switchLevel = plusfactor * System.Math.Max(plusfactor2 * vRdc1_m2, vmin_m2) * m_ucrit * d + (m_Acrit * m_SIGMA_0 * BetaFactor);
                    else
                        switchLevel = plusfactor * System.Math.Max(plusfactor2 * vRdc1_m2, vmin_m2) * m_ucrit * d + m_SIGMA_0_RedFactor * m_Acrit * m_SIGMA_0 * BetaFactor;
                    break;
                case EnumDictionary.SlabTyp.SingleFoundation:
                    // Single foundations get the 1.2 only for ETAD with m_ax/d above 2.
                    if (DesignCode == "ETAD" && m_ax / d > 2)
                        plusfactor2 = 1.2;

                    if (IsSigma0Auto)
                        switchLevel = plusfactor * System.Math.Max(plusfactor2 * vRdc1_m2, vmin_m2) * m_ucrit * d / (1 - this.m_Acrit / (this.m_lx * this.m_ly));
                    else
                        switchLevel = plusfactor * System.Math.Max(plusfactor2 * vRdc1_m2, vmin_m2) * m_ucrit * d + (m_Acrit * m_SIGMA_0 * BetaFactor);
                    break;
                default:
                    return false;
            }

            // A β·VEdInput at or below the level raises the question; above it nothing switches.
            if (m_VEdInput * BetaFactor <= switchLevel)
            {
                ParameterRequest<YesNoRequest> r = new ParameterRequest<YesNoRequest>("SwitchHDBZToHDB", YesNoRequest.Yes);
                OnRequesting(r);

                if (r.Answer == YesNoRequest.Yes)
                {
                    IsSwitchToHDB = true;
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Returns at once for single foundations, leaving the zeros from Init. Two-sided
        /// directions take max(dimension + 2·(erf_ls + 1.5·d), dimension + 6·d). a 400, d 250 and
        /// erf_ls 200 give max(1550, 1900) = 1900.
        /// </summary>
        virtual protected void Calculation_Minimum_Bar_Length()
        {
            if (SlabType == EnumDictionary.SlabTyp.SingleFoundation)
            {
                return;
            }

            switch (GeoCase)
            {
                case 1:
                case 10:
                    l_bar_x_Formula = @"{0} + 2 * l</BOT/bd/>";
                    l_bar_y_Formula = @"{0} + 2 * l</BOT/bd/>";

                    l_bar_x = System.Math.Max(a + 2 * m_erf_ls + 2 * m_DistanceFactor_ua * d, a + 6 * d);
                    l_bar_y = System.Math.Max(b + 2 * m_erf_ls + 2 * m_DistanceFactor_ua * d, b + 6 * d);
                    break;
                case 2:
                    l_bar_x_Formula = @"{0} + 2 * l</BOT/bd/>";
                    l_bar_y_Formula = @"{0} + l</BOT/bd/>";

                    l_bar_x = System.Math.Max(a + 2 * m_erf_ls + 2 * m_DistanceFactor_ua * d, a + 6 * d);
                    // One-sided directions use half of each term and add the edge distance e or c
                    // after the max.
                    l_bar_y = System.Math.Max(b + m_erf_ls + m_DistanceFactor_ua * d, b + 3 * d) + e;
                    break;
                case 3:
                    l_bar_x_Formula = @"{0} + l</BOT/bd/>";
                    l_bar_y_Formula = @"{0} + 2 * l</BOT/bd/>";

                    l_bar_x = System.Math.Max(a + m_erf_ls + m_DistanceFactor_ua * d, a + 3 * d) + c;
                    l_bar_y = System.Math.Max(b + 2 * m_erf_ls + 2 * m_DistanceFactor_ua * d, b + 6 * d);
                    break;
                case 4:
                    l_bar_x_Formula = @"{0} + l</BOT/bd/>";
                    l_bar_y_Formula = @"{0} + l</BOT/bd/>";

                    l_bar_x = System.Math.Max(a + m_erf_ls + m_DistanceFactor_ua * d, a + 3 * d) + c;
                    l_bar_y = System.Math.Max(b + m_erf_ls + m_DistanceFactor_ua * d, b + 3 * d) + e;
                    break;
                case 5:
                    l_bar_x_Formula = @"{0} + 2 * l</BOT/bd/>";
                    l_bar_y_Formula = @"{0} + 2 * l</BOT/bd/>";

                    l_bar_x = System.Math.Max(a + 2 * m_erf_ls + 2 * m_DistanceFactor_ua * d, a + 6 * d);
                    // Circles use one length for both directions.
                    l_bar_y = l_bar_x;
                    break;
                case 6:
                    l_bar_x_Formula = @"{0} + 2 * l</BOT/bd/>";
                    l_bar_y_Formula = @"{0} + l</BOT/bd/>";

                    l_bar_x = System.Math.Max(a + 2 * m_erf_ls + 2 * m_DistanceFactor_ua * d, a + 6 * d);
                    l_bar_y = System.Math.Max(a + m_erf_ls + m_DistanceFactor_ua * d, a + 3 * d) + e;
                    break;
                case 7:
                    l_bar_x_Formula = @"{0} + l</BOT/bd/>";
                    l_bar_y_Formula = @"{0} + l</BOT/bd/>";

                    l_bar_x = System.Math.Max(a + m_erf_ls + m_DistanceFactor_ua * d, a + 3 * d) + c;
                    l_bar_y = System.Math.Max(a + m_erf_ls + m_DistanceFactor_ua * d, a + 3 * d) + e;
                    break;
                case 8:
                    l_bar_x_Formula = @"{0} + 2 * l</BOT/bd/>";
                    l_bar_y_Formula = @"{0} + 2 * l</BOT/bd/>";

                    l_bar_x = System.Math.Max(a + m_erf_ls + m_DistanceFactor_ua * d, a + 3 * d);
                    l_bar_y = System.Math.Max(a + m_erf_ls + m_DistanceFactor_ua * d, a + 3 * d);

                    // Case 8 also records the part of the bar beyond a.
                    l_bar_x_Slablength = l_bar_x - a;
                    l_bar_x_Slablength_Formula = @"{0} + l</BOT/bd/>";
                    break;
                case 9:
                    l_bar_x_Formula = @"{0} + 2 * l</BOT/bd/>";
                    l_bar_y_Formula = @"{0} + 2 * l</BOT/bd/>";

                    l_bar_x = System.Math.Max(a + 2 * m_erf_ls + 2 * m_DistanceFactor_ua * d, a + 6 * d);
                    l_bar_y = System.Math.Max(b + m_erf_ls + m_DistanceFactor_ua * d, b + 3 * d);

                    l_bar_y_Slablength = l_bar_y - b;
                    l_bar_y_Slablength_Formula = @"{0} + l</BOT/bd/>";
                    break;
            }

            // Replaces '*' with '·' and adds a space inside the /bd/ tag for display.
            l_bar_x_Formula = l_bar_x_Formula.Replace('*', '·').Replace("/bd/", "/ bd/");
            l_bar_y_Formula = l_bar_y_Formula.Replace('*', '·').Replace("/bd/", "/ bd/");
        }

        #endregion IRefreshImplentation
    }
}
