/*
 * Designs the anchor shear reinforcement of a slab strip at a support. The Concrete and Alpha
 * setters fill the strength values and the radian angle. Calculation then derives the concrete
 * shear resistance, and one of three paths chosen by ShearReinforcementInputType gives the
 * required anchor area per m², the anchor grid, the anchor resistance and the anchored length.
 * SetAnchorDistance collects one candidate grid per diameter in the shared distances list, sorts
 * it and copies the chosen entry into m_sa, m_sb, m_dA and m_ny. CreateSOLMENIAElements turns
 * those values into element designations and rail positions. Each step writes labelled values to
 * Reporting, and failed designs are reported through m_ErrorCode; Clear resets most computed
 * results between runs.
 */
using SOLRITO.Contracts;
using SOLRITO.Contracts.HDBS;
using SellaVia.Common;
using SellaVia.Math;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Text.RegularExpressions;
using System.Linq;
using System.Threading.Tasks;

namespace SOLRITO.Calculation.Kernel.SOLMENIA
{
    #region Rechenkern SIA262_2013

    /// <summary>
    /// Inputs, coefficients and results all live in fields, and the explicit interface members at
    /// the end read the same fields. A value read there therefore belongs to the last Calculation
    /// run, until Clear resets it.
    /// </summary>
    internal class SOLMENIACalculationSIA262_2013Core : HDBSCalculationCoreBase
        , ISIA262_2013ResultHDBSValues, ICalculationResult, ICalculationErrorResult, IResultHDBSValues
    {
        /// <summary>
        /// Design compressive strength, chosen from the concrete class in the Concrete setter and
        /// used only in m_VRdc_max; it stays 0 until Concrete is set.
        /// </summary>
        private double m_fcd;
        /// <summary>
        /// Bemessungswert der Einzelwiderstands der Querkraft bzw. der Schubtragfähigkeit von Betonbauteilen [N/mm²]
        /// </summary>
        private double m_Tau_cd;
        /// <summary>
        /// First number of the concrete class, e.g. 30 for "C30/37". It enters the minimum anchor
        /// area through sqrt(m_fck / 30), which is 1 at fck 30.
        /// </summary>
        private double m_fck;
        /// <summary>
        /// Used only in Epsilon_v. The Steel setter replaces it, while anchor resistance and
        /// required areas use the fixed m_fsdSOLRITO.
        /// </summary>
        private double m_fsd = 434.7826086956522;
        /// <summary>
        /// The SOLRITO anchor steel values are fixed. Steel only changes m_fsd, which feeds ε_v.
        /// </summary>
        private double m_fsdSOLRITO = 434.7826086956522;
        /// <summary>
        /// Enters the minimum-area term as 500 / m_fskSOLRITO, which is 1 with this value.
        /// </summary>
        private double m_fskSOLRITO = 500;
        /// <summary>
        /// Inclination in degrees as set through Alpha; every formula uses the radian copy instead.
        /// </summary>
        private double m_alpha;
        /// <summary>
        /// Written only by the Alpha setter, so Alpha must be set before Calculation, or the tan
        /// and cot terms are evaluated at 0.
        /// </summary>
        private double m_alphaRAD;
        /// <summary>
        /// Upper limit from the concrete compression field. Calculation_Aswreq and Input_Vd stop
        /// with error 10 when the support force exceeds it.
        /// </summary>
        private double m_VRdc_max;
        /// <summary>
        /// Resistance of the chosen anchor grid, computed only after SetAnchorDistance has fixed
        /// m_dA, m_sa, m_sb and m_ny.
        /// </summary>
        private double m_VRds;
        /// <summary>
        /// Shear resistance without anchors; a design shear above it makes anchors necessary.
        /// </summary>
        private double m_VRdc;
        /// <summary>
        /// Tolerance in the quantity and spacing comparisons of SetAnchorDistance, so that a grid
        /// meeting a limit exactly is not dropped through floating-point error.
        /// </summary>
        private double eps = 0.001;
        /// <summary>
        /// Support force. Input_Vd uses it unchanged as the design shear; Calculation_Aswreq
        /// subtracts the distributed load up to the control section.
        /// </summary>
        private double m_Ad;
        /// <summary>
        /// Design shear at the control section. Calculation_Aswreq and Input_Vd set it;
        /// Input_Aswreq leaves it unchanged.
        /// </summary>
        private double m_Vd;
        /// <summary>
        /// Shear left at the end of the anchored length m_lA. It is compared with m_VRdc to set
        /// m_IsShearReinforcementRequiredOutsideOfTheArea.
        /// </summary>
        private double m_Vda;
        /// <summary>
        /// 1 / (1 + Epsilon_v · dm · kg), so it is at most 1 whenever all three terms are
        /// non-negative.
        /// </summary>
        private double m_kd;
        /// <summary>
        ///  Beiwert zur Berücksichtigung der Verformung
        /// </summary>
        private double m_Epsilon_v;
        /// <summary>
        /// Beiwert zur Berücksichtigung des Grösskorndurchmessers
        /// </summary>
        private double m_kg;
        /// <summary>
        /// kg is 48 / (16 + Dmax) floored at 1, so any Dmax of 32 or more gives kg 1 and Dmax 16
        /// gives 1.5.
        /// </summary>
        private double m_Dmax;
        /// <summary>
        /// Scales Epsilon_v linearly; 0 gives Epsilon_v 0 and therefore kd 1.
        /// </summary>
        private double m_md_mRd;
        /// <summary>
        /// Feeds kd, the dm/2 control-section offset, the largest diameter allowed in
        /// SetAnchorDistance and the diameter flags in SetStudAvailable.
        /// </summary>
        private double m_dm;
        /// <summary>
        /// Lever arm in m_VRdc_max, the second control section z · cot α, and every anchor area and
        /// resistance formula.
        /// </summary>
        private double m_z;
        /// <summary>
        /// Width over which per-metre quantities are spread. With any slab width option other than
        /// KommaFestlegen, it also fixes how many anchor rows fit across.
        /// </summary>
        private double m_beff;
        /// <summary>
        /// A positive value before SetAnchorDistance is kept as a fixed input, while zero or less
        /// lets the method compute it. The chosen value is written back here.
        /// </summary>
        private double m_sa;
        /// <summary>
        /// Same rule as m_sa: positive is fixed input, zero or less is computed, and the chosen
        /// value is written back.
        /// </summary>
        private double m_sb;
        /// <summary>
        /// A third of it, or half for intermediate supports, is added to the distance of both
        /// control sections.
        /// </summary>
        private double m_t;
        /// <summary>
        /// Divides m_fsd in Epsilon_v, e.g. 434.78 / 205000 ≈ 0.00212 before the md_mRd factor.
        /// </summary>
        private double m_Es = 205000;
        /// <summary>
        /// Factor in m_VRdc_max; Clear sets it back to the same value.
        /// </summary>
        private double m_kc = 0.55;
        /// <summary>
        /// Provided area of the chosen grid. It is divided by beff/1000 when rows are counted
        /// across the width, so it stays per m² either way.
        /// </summary>
        private double m_a_sw_prov;
        /// <summary>
        /// Required area per anchor. Clear keeps it only while the input type is InputAswReq.
        /// </summary>
        private double m_req_As_sw;
        /// <summary>
        /// Input for the InputAswReq path and output of the other two paths. Clear never resets it.
        /// </summary>
        private double m_req_As_sw_m2;
        /// <summary>
        /// sqrt(fck/30) · 500 / fsk · 1000, e.g. 1000 at fck 30; it is also the lower bound inside
        /// m_req_As_sw_m2.
        /// </summary>
        private double m_min_As_sw_m2;
        /// <summary>
        /// Diameter of a circle whose area is m_req_As_sw.
        /// </summary>
        private double m_req_dA;
        /// <summary>
        /// Chosen diameter. It is 0 when no grid was found, and CreateSOLMENIAElements then does
        /// nothing.
        /// </summary>
        private double m_dA;
        private double m_AsVd;
        /// <summary>
        /// Rows across beff of the chosen grid. It is -1 when that grid's branch did not count
        /// rows, and 0 when no grid was found.
        /// </summary>
        private int m_ny;
        /// <summary>
        /// Forces sb equal to sa, giving a square grid.
        /// </summary>
        private bool m_SbLikeSa;
        /// <summary>
        /// Lower bound passed to the count strategy. While it is 2, parallel alignment raises an
        /// odd row count to an even one.
        /// </summary>
        private int m_min_nL = 2;
        /// <summary>
        /// Anchored length used until Calculation_Aswreq derives it from the loads; Input_Aswreq
        /// and Input_Vd keep the current value.
        /// </summary>
        private double m_lA = 2000;
        /// <summary>
        /// Splits each rail's anchor total into counts per element.
        /// </summary>
        private IAnchorCountsStrategy m_AnchorCountsStrategy;
        /// <summary>
        /// Cached summary text. The SumElements getter builds it on its first read, and Clear
        /// empties it.
        /// </summary>
        private string m_SumElements;
        /// <summary>
        /// Number of rail positions on this slab's side. CreateSOLMENIAElements increments it, and
        /// only Clear resets it.
        /// </summary>
        private int m_SumElementsCount;
        /// <summary>
        /// Selects t/3 for end supports and t/2 for intermediate supports in Calculation_Aswreq.
        /// </summary>
        private ESupportType m_SupportType;
        /// <summary>
        /// Only PointLoad triggers the width query in PointLoadSlabWidthNotEqualBPlusDm.
        /// </summary>
        private ELoadOption m_LoadOption;
        /// <summary>
        /// Chooses which of the three design paths Calculation runs, and whether Clear keeps
        /// m_req_As_sw.
        /// </summary>
        private EShearReinforcementInputType m_shearReinforcementInputType;
        /// <summary>
        /// Set when the shear at the end of the anchored length still exceeds m_VRdc.
        /// </summary>
        private bool m_IsShearReinforcementRequiredOutsideOfTheArea = false;
        /// <summary>
        /// Candidate grids, at most one per diameter per SetAnchorDistance call; the method adds to
        /// the list and sorts it. Clear empties it, otherwise earlier candidates compete in the
        /// next selection.
        /// </summary>
        private List<AnchorDistance> distances = new List<AnchorDistance>();

        #region Konstruktoren

        /// <summary>
        /// isLeftSlab, kept by the base class, later decides whether rail positions are created or
        /// added, and which side's positions are counted.
        /// </summary>
        public SOLMENIACalculationSIA262_2013Core(IApplicationService serviceContainer
            , IServiceProvider serviceProvider, bool isLeftSlab)
            : base(serviceContainer, serviceProvider, isLeftSlab)
        {
            // The strategy assigned here is the one GetAnchorCounts is called on in
            // CreateSOLMENIAElements.
            m_AnchorCountsStrategy = new Strategies.UniformlyAnchorCountsStrategy();
        }
        #endregion

        /// <summary>
        /// B500 matches the initial value of m_fsd, so no setter call is needed for that grade.
        /// </summary>
        ESteelGrad steel = ESteelGrad.B500;
        public ESteelGrad Steel
        {
            get { return steel; }
            set
            {
                steel = value;
                // Reset first, so that switching from B700 back to any other grade restores the
                // default value.
                m_fsd = 434.7826086956522;

                // Grades are compared by their enum names, and only B700 changes m_fsd. A higher
                // m_fsd raises Epsilon_v and so lowers kd and m_VRdc.
                if ((steel.ToString()).Equals((ESteelGrad.B700.ToString())))
                    m_fsd = 608.6956521739131;
            }
        }

        /// <summary>
        /// Schubbewehtung a,sw,req berechnen oder eingeben
        /// </summary>
        [Description("Schubbewehtung a,sw,req berechnen oder eingeben")]
        public EShearReinforcementInputType ShearReinforcementInputType
        {
            get { return m_shearReinforcementInputType; }
            set { m_shearReinforcementInputType = value; }
        }

        /// <summary>
        /// Lastoption Linien- oder Punktlast
        /// </summary>
        [Description("Lastoption Linien- oder Punktlast")]
        public ELoadOption LoadOption
        {
            get { return m_LoadOption; }
            set { m_LoadOption = value; }
        }

        /// <summary>
        /// rechn. Auflager und Auflagertyp
        /// </summary>
        [Description("rechn. Auflager und Auflagertyp")]
        public SOLRITO.Contracts.HDBS.ESupportType SupportType
        {
            get { return m_SupportType; }
            set { m_SupportType = value; }
        }

        /// <summary>
        /// Länge des ankerbewehrten Bereichs
        /// </summary>
        [Description("Länge des ankerbewehrten Bereichs")]
        public Double lA
        {
            get { return m_lA; }
            set { m_lA = value; }
        }

        public override string Concrete
        {
            get { return base.Concrete; }
            set
            {
                // The base setter runs first and the text is read back through this.Concrete, so
                // the parsing sees what the getter returns.
                base.Concrete = value;
                // Two two-digit numbers around a slash, with optional spaces; "C30/37" and "C 30 /
                // 37" both give groups 30 and 37.
                string pattern = @"C *(\d{2}) *\/ *(\d{2})";
                Match m = Regex.Match(this.Concrete, pattern);
                this.m_fck = Convert.ToDouble(m.Groups[1].Value);
                // The second number picks fcd and Tau_cd. A number not listed leaves both at their
                // previous values, which are 0 on a new object. Example: "C30/37" gives fck 30,
                // fcd 20 and Tau_cd 1.1.
                switch (m.Groups[2].Value)
                {
                    case "25":
                        this.m_fcd = 13.5;
                        this.m_Tau_cd = .9;
                        break;
                    case "30":
                        this.m_fcd = 16.5;
                        this.m_Tau_cd = 1.0;
                        break;
                    case "37":
                        this.m_fcd = 20;
                        this.m_Tau_cd = 1.1;
                        break;
                    case "45":
                        this.m_fcd = 22;
                        this.m_Tau_cd = 1.2;
                        break;
                    case "50":
                        this.m_fcd = 24.00;
                        this.m_Tau_cd = 1.25;
                        break;
                    case "55":
                        this.m_fcd = 26.00;
                        this.m_Tau_cd = 1.35;
                        break;
                    case "60":
                        this.m_fcd = 28.00;
                        this.m_Tau_cd = 1.400;
                        break;
                }
            }
        }
        /// <summary>
        /// Verhältnis des Biegemoments und des Biegewiderstands
        /// </summary>
        [System.ComponentModel.Description("Verhältnis des Biegemoments und des Biegewiderstands")]
        public double md_mRd
        {
            get { return m_md_mRd; }
            set { m_md_mRd = value; }
        }
        /// <summary>
        /// Bemessungswert des Widerstands des Betondruckfeldes [N]
        /// </summary>
        [System.ComponentModel.Description("Bemessungswert des max. Widerstands des Betondruckfeldes [N]")]
        public double VRdc_max
        {
            get { return m_VRdc_max; }
        }
         /// <summary>
        /// Bemessungswert der Querkraft [N]
        /// </summary>
        [System.ComponentModel.Description("Bemessungswert der Querkraft [N]")]
        public double Vd
        {
            get { return m_Vd; }
        }        
        /// <summary>
        /// Querkraft außerhalb der SOLRITO-S-Elemente [N]
        /// </summary>
        [System.ComponentModel.Description("Querkraft außerhalb der SOLRITO-S-Elemente [N]")]
        public double Vda
        {
            get { return m_Vda; }
        }        
        /// <summary>
        /// Bemessungswert des Querkraftwiderstands [N]
        /// </summary>
        [System.ComponentModel.Description("Bemessungswert des Querkraftwiderstands [N]")]
        public double VRdc
        {
            get { return m_VRdc; }
        }        
        /// <summary>
        /// Bemessungswert des Widerstands der SOLRITO [N]
        /// </summary>
        [System.ComponentModel.Description("Bemessungswert des Widerstands der SOLRITO [N]")]
        public double VRds
        {
            get { return m_VRds; }
        }
        /// <summary>
        /// erforderliche Querschnittsfläche der Anker [mm²]
        /// </summary>
        [System.ComponentModel.Description("erforderliche Querschnittsfläche der Anker [mm²]")]
        public double req_As_sw
        {
            get { return m_req_As_sw; }
            set { m_req_As_sw = value; }
        }
        /// <summary>
        /// erforderliche Querschnittsfläche der Anker [mm²/m²]
        /// </summary>
        [System.ComponentModel.Description("erforderliche Querschnittsfläche der Anker [mm²/m²]")]
        public double req_As_sw_m2
        {
            get { return m_req_As_sw_m2; }
            set { m_req_As_sw_m2 = value; }
        }
        /// <summary>
        /// Bewehrung im Zuggurt infolge Querkraft bauseits [mm²]
        /// </summary>
        [System.ComponentModel.Description("Bewehrung im Zuggurt infolge Querkraft bauseits [mm²]")]
        public double AsVd
        {
            get { return m_AsVd; }
        }
        /// <summary>
        /// erforderlicher Ankerdurchmesser [mm]
        /// </summary>
        [System.ComponentModel.Description("erforderlicher Ankerdurchmesser [mm]")]
        public double req_dA
        {
            get { return m_req_dA; }
        }
        /// <summary>
        /// Ankerdurchmesser [mm]
        /// </summary>
        [System.ComponentModel.Description("Ankerdurchmesser [mm]")]
        public double dA
        {
            get { return m_dA; }
        }
        /// <summary>
        /// vorhandene Bewehrung (mm²/m²) bzw. (mm²)
        /// </summary>
        [System.ComponentModel.Description("vorhandene Bewehrung (mm²/m²) bzw. (mm²)")]
        public double a_sw_prov
        {
            get { return m_a_sw_prov; }
        }
        /// <summary>
        /// Beiwert zur Bestimmung des Querkraftwiderstandes von Platten
        /// </summary>
        [System.ComponentModel.Description("Beiwert zur Bestimmung des Querkraftwiderstandes von Platten")]
        public double kd
        {
            get { return m_kd; }
        }
        /// <summary>
        /// Beiwert zur Berücksichtigung der Verformung
        /// </summary>
        [System.ComponentModel.Description("Beiwert zur Berücksichtigung der Verformung")]
        public double Epsilon_v
        {
            get { return m_Epsilon_v; }
        }
        /// <summary>
        /// Beiwert zur Berücksichtigung des Grösskorndurchmessers
        /// </summary>
        [System.ComponentModel.Description("Beiwert zur Berücksichtigung des Grösskorndurchmessers")]
        public double kg
        {
            get { return m_kg; }
        }
        /// <summary>
        /// Grösstkorn der Gesteinskörnung  [mm]
        /// </summary>
        [System.ComponentModel.Description("Grösstkorn der Gesteinskörnung  [mm]")]
        public double Dmax
        {
            get { return m_Dmax; }
            set { m_Dmax = value; }
        }
        /// <summary>
        /// Ankerabstand in Längsrichtung [mm]
        /// </summary>
        [System.ComponentModel.Description("Ankerabstand in Längsrichtung [mm]")]
        public double sa
        {
            get { return m_sa; }
            set { m_sa = value; }
        }
        /// <summary>
        /// Ankerabstand in Querrichtung [mm]
        /// </summary>
        [System.ComponentModel.Description("Ankerabstand in Querrichtung [mm]")]
        public double sb
        {
            get { return m_sb; }
            set { m_sb = value; }
        }
        /// <summary>
        /// Auflagerkraft [N]
        /// </summary>
        [System.ComponentModel.Description("Auflagerkraft [N]")]
        public double Ad
        {
            get { return m_Ad; }
            set { m_Ad = value; }
        }
        /// <summary>
        /// mitwirkende Plattenbreite [mm]
        /// </summary>
        [System.ComponentModel.Description("mitwirkende Plattenbreite [mm]")]
        public double beff
        {
            get { return m_beff; }
            set { m_beff = value; }
        }
        /// <summary>
        /// Druckfeldneigung [°]
        /// </summary>
        [System.ComponentModel.Description("Druckfeldneigung [°]")]
        public double Alpha
        {
            get { return m_alpha; }
            set
            {
                m_alpha = value;
                // Keeps the radian copy in step, e.g. 45 gives 0.7854, with tan 1 and sin · cos
                // 0.5.
                m_alphaRAD = m_alpha * Math.PI / 180.0;
            }
        }
        /// <summary>
        /// mittlere statische Nutzhöhe [mm]
        /// </summary>
        [System.ComponentModel.Description("mittlere statische Nutzhöhe [mm]")]
        public double dm
        {
            get { return m_dm; }
            set { m_dm = value; }
        }          
        /// <summary>
        /// Hebelarm der inneren Kräfte [mm]
        /// </summary>
        [System.ComponentModel.Description("Hebelarm der inneren Kräfte [mm]")]
        public double z
        {
            get { return m_z; }
            set { m_z = value; }
        }        
        /// <summary>
        /// Auflagerbreite [mm]
        /// </summary>
        [System.ComponentModel.Description("Auflagerbreite [mm]")]
        public double t
        {
            get { return m_t; }
            set { m_t = value; }
        }
        /// <summary>
        /// sb = sa
        /// </summary>
        [System.ComponentModel.Description("sb = sa")]
        public bool SbLikeSa
        {
            get { return m_SbLikeSa; }
            set { m_SbLikeSa = value; }
        }

        /// <summary>
        /// Resets computed results before a new run. m_sa, m_sb, m_ny, m_lA, m_Vd and
        /// m_req_As_sw_m2 are left unchanged, and SetAnchorDistance treats a positive m_sa or m_sb
        /// as a fixed input.
        /// </summary>
        public override void Clear()
        {
            base.Clear();
            // Without this, grids from the previous run would stay in the sorted list and could be
            // selected again.
            distances.Clear();
            this.m_VRdc_max = 0;
            this.m_VRds = 0;
            this.m_VRdc = 0;
            this.m_Vda = 0;
            this.m_kd = 0;
            this.m_Epsilon_v = 0;
            this.m_kg = 0;
            this.m_kc = .55;
            // A per-anchor area entered for the InputAswReq path must survive the reset; every
            // other path recomputes it.
            if (m_shearReinforcementInputType != EShearReinforcementInputType.InputAswReq)
                this.m_req_As_sw = 0;
            this.m_req_dA = 0;
            this.m_dA = 0;
            this.m_AsVd = 0;
            this.m_min_As_sw_m2 = 0;
            // An empty cache makes the SumElements getter rebuild the text from m_ElementsOnRail
            // on its next read.
            this.m_SumElements = string.Empty; this.m_SumElementsCount = 0;
            this.m_IsShearReinforcementRequiredOutsideOfTheArea = false;
        }

        /// <summary>
        /// wenn Punktlast und beff ungleich b+dm
        /// </summary>
        /// <returns></returns>
        private bool PointLoadSlabWidthNotEqualBPlusDm()
        {
            // The check applies only to a calculated design with a non-zero point load outside a
            // data write-back; in every other case the calculation continues at once.
            if (m_shearReinforcementInputType != EShearReinforcementInputType.Calculation
                || m_LoadOption != SOLRITO.Contracts.ELoadOption.PointLoad || Math.Abs(m_PointGdQd) < 0.001 || m_isDataWritingBack)
                return true;

            // beff is expected to equal the loaded width plus dm within 0.001, e.g. PointB 300 and
            // dm 200 expect beff 500.
            if(Math.Abs(m_beff-(m_PointB + m_dm)) > 0.001)
            {
                // The request defaults to Yes and carries both widths, so the handler reached
                // through OnRequesting can show them.
                ParameterRequest<YesNoRequest> request = new ParameterRequest<YesNoRequest>("PointLoadSlabWidthNotEqualBPlusDm"
                    , YesNoRequest.Yes);
                request.Params.Add("beff", m_beff);
                request.Params.Add("beff+dm", m_PointB + m_dm);
                OnRequesting(request);
                YesNoRequest answ = request.Answer;
                switch (answ)
                {
                    // Yes marks a repeat and returns false, which makes Calculation return before
                    // computing anything.
                    case YesNoRequest.Yes:
                        m_isRepeated = true;
                        return false;
                    // No accepts the given width and the design goes on; an answer outside both
                    // cases also continues.
                    case YesNoRequest.No:
                        m_isRepeated = false;
                        break;
                }
            }
            return true;
        }

        /// <summary>
        /// Abstand der Anker in A - Richtung mit sb und Abstände dazu mit sa die Bedingungsabfrage
        /// </summary>
        /// <param name="req_As_sw_m2"></param>
        /// <returns></returns>
        private bool SetAnchorDistance(double req_As_sw_m2)
        {
            // Builds one grid per diameter, keeps those within the spacing limits, sorts them and
            // copies the first entry with an enabled diameter into the fields. It returns false
            // only after the AV check following Get_Stud_ha_ld, with code 1000. An empty selection
            // sets code 20 but still returns true.
            double da_max = 4.0 * Math.Sqrt(m_h * 0.1);
            // The dm ladder replaces the value just computed and sets the largest diameter tried.
            // For example, dm 200 gives 16, so 18, 20 and 25 are skipped, and dm below 159.99
            // allows none.
            if (m_dm < 159.99)
                da_max = 0.0;
            else if (m_dm < 180.98)
                da_max = 14.0;
            else if (m_dm < 220.98)
                da_max = 16.0;
            else if (m_dm < 260.98)
                da_max = 18.0;
            else if (m_dm < 340.98)
                da_max = 20.0;
            else if (m_dm < 600.98)
                da_max = 25.0;
            else
                da_max = 30.0;
            // The smaller of 400 and beff/1.5, e.g. beff 1000 gives 400 and beff 450 gives 300.
            double sb_max = Math.Min(400.0, beff / 1.5);

            Reporting.WriteLine();            
            Reporting.WriteLine("--- max Ankerdurchmesser und max. Ankerabstand");
            Reporting.WriteLine(String.Format("maxdA = {0:0.###} mm", da_max));
            Reporting.WriteLine(String.Format("sb_max = {0:0.#} mm", sb_max));

            // Must run before the loop; a positive AV.ErrorNr afterwards ends the method with code
            // 1000.
            this.Get_Stud_ha_ld();
            if (AV.ErrorNr > 0)
            {
                m_ErrorCode = 1000;
                return false;
            }

            // With parallel rails, two rows must fit within beff minus 40, e.g. beff 500 limits sb
            // to 230.
            if (m_alignment == EAnchorAlignment.Parallel)
                sb_max = Math.Min((m_beff - 40) / 2.0, sb_max);

            // Tries 10, 12, 14, 16, 18, 20 and then 25 in place of 22, and stops at the first
            // diameter above da_max.
            for (int dA1p = 10; dA1p <= 22; dA1p += 2)
            {
                int dA1 = dA1p;
                if (dA1p == 22)
                    dA1 = 25;
                if (dA1 > da_max + 0.0001) break;
                // dm · cot α capped at 25 dA, e.g. dm 200 at 45° with dA 12 gives min(200, 300) =
                // 200.
                double sa_max = Math.Min(m_dm / Math.Tan(this.m_alphaRAD), 25.0 * dA1);
                Reporting.WriteLine(String.Format("sa_max (dA = {1}) = {0:0.#} mm", sa_max, dA1));

                // Asw is the number of anchors of this diameter needed per m². For example, 3833
                // mm²/m² with dA 12 (113.1 mm²) needs about 33.9.
                double Ast = Math.PI / 4.00 * Math.Pow(dA1, 2.0);
                double Asw = req_As_sw_m2 / Ast;
                AnchorDistance distance = new AnchorDistance();
                distance.dA = dA1;
                // -1 stands until a branch counts rows across the width. With -1, a_sw_prov uses
                // the per-area formula.
                distance.ny = -1;
                // Lower limit for both spacings, e.g. 72 for dA 12.
                double sa_min = 6.0 * dA1;

                // Spacing sa not given: both spacings are derived from Asw.
                if (this.m_sa <= 0.0)
                {
                    if (SbLikeSa) //quadratische Matrix
                    {
                        // Rows are counted with an edge distance on each side. Trace with beff
                        // 1000, Asw 33.9 and edge distance 50: 1000/sqrt(33.9) ≈ 171.8 gives ny 6,
                        // and sb comes from (1000 − 100)/5 = 180.
                        if (m_SlabWidthOption != ESlabWidthOption.KommaFestlegen)
                        {
                            double edgeDistance = GetEdgeDistance(dA1);
                            int ny = MathPlus.RoundUp<int>(m_beff / (1000.0 / Math.Sqrt(Asw)));
                            distance.sb = MathPlus.RoundDown((m_beff - 2 * edgeDistance) / (ny - 1), -1);
                            distance.sa = distance.sb;
                            double asw_prov = 1000.0 / distance.sa;
                            // Adds rows while sb exceeds sb_max, or while the rows give fewer
                            // anchors per metre of length than beff/1000 · Asw and sb is still
                            // above sa_min. In the trace, 6 rows at 180 give 33.3 < 33.9, so ny
                            // becomes 7 with sb 150, giving 46.7.
                            while (distance.sb > sb_max || asw_prov * ny < m_beff / 1000.0 * Asw - eps && distance.sb > sa_min)
                            {
                                ny += 1;
                                distance.sb = MathPlus.RoundDown((m_beff - 2 * edgeDistance) / (ny - 1), -1);
                                distance.sa = distance.sb;
                                asw_prov = 1000.0 / distance.sa;
                            }
                            distance.sa = distance.sb;
                            distance.ny = ny;
                            asw_prov = 1000.0 / distance.sa;
                            // If the loop stopped at sa_min with too few anchors, this diameter
                            // gives no candidate.
                            if (asw_prov * ny < m_beff / 1000.0 * Asw - eps)
                                continue;
                        }
                        else
                        {
                            // With KommaFestlegen, the square spacing is 1000/sqrt(Asw) limited by
                            // sa_max and sb_max, and ny stays -1.
                            distance.sa = MathPlus.RoundDown(Math.Min(Math.Min(1000.0 / Math.Sqrt(Asw), sa_max), sb_max), -1);
                            distance.sb = distance.sa;
                        }
                    }
                    else if (m_sb <= 0.0)
                    {
                        // Preset for a free sb; both branches below overwrite it.
                        distance.sb = MathPlus.RoundDown(sb_max, -1);
                        if (m_SlabWidthOption == ESlabWidthOption.KommaFestlegen)
                        {
                            // Starting from sqrt(Asw/2) makes sb about twice sa. With Asw 33.9 the
                            // unrounded values are sb ≈ 242.9 and sa ≈ 121.4.
                            distance.sb = MathPlus.RoundDown(Math.Min(sb_max, 1000.0 / Math.Sqrt(Asw / 2.0)), -1); //sb
                            double asw_prov = 1000.0 / distance.sb;
                            double aAsw = Asw / asw_prov;
                            distance.sa = MathPlus.RoundDown(1000.0 / aAsw, -1);
                            // If sa is too long, it is clamped to sa_max and sb recomputed to keep
                            // the area; if sa_max is already below sa_min, the diameter is
                            // dropped.
                            if (distance.sa > sa_max)
                            {
                                if (sa_max < sa_min) continue;
                                distance.sa = MathPlus.RoundDown(sa_max, -1);
                                aAsw = 1000.0 / distance.sa;
                                asw_prov = Asw / aAsw;
                                distance.sb = MathPlus.RoundDown(Math.Min(sb_max, 1000.0 / asw_prov), -1);
                            }
                            // If sa is too short, it is raised to sa_min and sb recomputed the
                            // same way.
                            if (distance.sa < sa_min)
                            {
                                distance.sa = MathPlus.RoundUp(sa_min, -1);
                                aAsw = 1000.0 / distance.sa;
                                asw_prov = Asw / aAsw;
                                distance.sb = MathPlus.RoundDown(Math.Min(sb_max, 1000.0 / asw_prov), -1);
                            }
                        }
                        else //Abstand berechnen
                        {
                            // Starts from sb = 1000/sqrt(Asw/2) and counts rows over beff. The
                            // rows are then spread between the two edge distances, and rows are
                            // added until sb fits sb_max.
                            double edgeDistance = GetEdgeDistance(dA1);
                            distance.sb = MathPlus.RoundDown(1000.0 / Math.Sqrt(Asw / 2), -1);
                            int ny = MathPlus.RoundUp<int>(m_beff / distance.sb);
                            distance.sb = MathPlus.RoundDown((m_beff - 2 * edgeDistance) / (ny - 1), -1);
                            while (distance.sb > sb_max)
                            {
                                ny += 1;
                                distance.sb = MathPlus.RoundDown((m_beff - 2 * edgeDistance) / (ny - 1), -1);
                            }
                            // Parallel rails with a two-anchor minimum per element need an even
                            // number of rows.
                            if (this.m_alignment == EAnchorAlignment.Parallel && this.m_min_nL == 2 && ny % 2 == 1)
                                ny += 1;
                            //check
                            if (this.m_alignment == EAnchorAlignment.Parallel && ny * distance.sb > m_beff - 40)
                                distance.sb = MathPlus.RoundDown((m_beff - 40) / ny, -1);

                            // Anchors per metre of length each row must supply, e.g. Asw 33.9 on
                            // beff 1000 with ny 7 gives 4.84 and so sa ≈ 206.
                            double aAsw = Asw * (m_beff / 1000.0) / ny;
                            // sa_max caps sa here only for dA 10, or when the diameter is not
                            // automatic. Otherwise a too long sa removes the candidate in the
                            // final filter.
                            if (dA1 == 10 || !m_IsdAauto)
                            {
                                distance.sa = MathPlus.RoundDown(Math.Min(1000.0 / aAsw, sa_max), -1);
                            }
                            else
                                distance.sa = MathPlus.RoundDown(1000.0 / aAsw, -1);
                            distance.ny = ny;
                        }
                    }
                    else
                    {
                        // sb given: asw_prov stays 1000/sb, while the rows and the per-row demand
                        // aAsw follow from the width.
                        distance.sb = this.m_sb;
                        double asw_prov = 1000.0 / distance.sb;
                        double aAsw = Asw / asw_prov;
                        if(m_SlabWidthOption != ESlabWidthOption.KommaFestlegen)
                        {
                            double edgeDistance = GetEdgeDistance(dA1); //sa
                            // Rows between the edge distances, plus one: (1000 − 100)/150 = 6
                            // gives 7.
                            int ny = MathPlus.RoundDown<int>((m_beff-2*edgeDistance) / m_sb) +1;
                            aAsw = m_beff / 1000.0 * Asw / ny;
                            if (this.m_alignment == EAnchorAlignment.Parallel && this.m_min_nL == 2 && ny % 2 == 1)
                                ny += 1;
                            //check
                            if (this.m_alignment == EAnchorAlignment.Parallel && ny * distance.sb > m_beff - 40)
                            {
                                // If the parallel rows do not fit into beff − 40, one row fewer is
                                // tried. The diameter is skipped unless ny − 1 is at least
                                // asw_prov, ny − 1 rows fit, and the original ny is not even while
                                // the minimum is 2.
                                if (!(ny - 1 >= asw_prov && (ny - 1) * distance.sb <= m_beff - 40 && !(this.m_min_nL == 2 && ny % 2 == 0)))
                                    continue;
                                ny -= 1;
                            }
                            distance.ny = ny;
                        }
                        // With KommaFestlegen, aAsw is Asw · sb / 1000 and ny stays -1.
                        distance.sa = MathPlus.RoundDown(Math.Min(1000.0 / aAsw, sa_max), -1);
                    }
                }
                else
                {
                    // sa given: it is kept, and only sb, ny and the capacity check follow from it.
                    distance.sa = this.m_sa;
                        
                    if (SbLikeSa) //quadratische Matrix
                    {
                        // Square grid on the given spacing; the diameter is kept only if enough
                        // anchors result.
                        distance.sb = distance.sa;
                        double asw_prov = 1000.0 / distance.sa;
                        double asx = 1000.0 / distance.sb;
                        if (m_SlabWidthOption != ESlabWidthOption.KommaFestlegen)
                        {
                            double edgeDistance = GetEdgeDistance(dA1);
                            // Parallel alignment reserves sa + 20 at the edges when that exceeds
                            // twice the edge distance.
                            distance.ny = MathPlus.RoundDown<int>((m_beff -2*edgeDistance)/ distance.sb)+1;
                            if(m_alignment == EAnchorAlignment.Parallel)
                                distance.ny = MathPlus.RoundDown<int>((m_beff-Math.Max(2*edgeDistance,m_sa + 20)) / distance.sb) + 1;
                            // asx now holds the row count, so asw_prov · asx is anchors per metre
                            // of length over the whole width, checked against beff/1000 · Asw.
                            asx = distance.ny;
                            if (asw_prov * asx < m_beff / 1000.0 * Asw - eps)
                                continue;
                        }
                        else if (asw_prov * asx < Asw - eps)
                            continue;
                    }
                    else if (m_sb <= 0.0)
                    {
                        // Free sb from the area balance: aAsw1 = Asw / (1000/sa), and sb =
                        // 1000/aAsw1, limited by sb_max.
                        double aAsw = 1000.0 / distance.sa;
                        double aAsw1 = Asw / aAsw;
                        distance.sb = MathPlus.RoundDown(Math.Min(1000.0 / aAsw1, sb_max), -1);
                        if (m_SlabWidthOption != ESlabWidthOption.KommaFestlegen)
                        {
                            // Over the whole width, aAsw1 becomes the number of rows needed, e.g.
                            // Asw 33.9, beff 1000 and sa 150 give 5.09.
                            aAsw1 = m_beff / 1000.0 * Asw / aAsw;
                            distance.sb = MathPlus.RoundDown(m_beff / aAsw1, -1);
                            //Seitenabstände rechts und links
                            double edgeDistance = GetEdgeDistance(dA1);
                            int ny = MathPlus.RoundDown<int>((m_beff -2*edgeDistance)/ distance.sb) +1;
                            // The header alone advances ny until it is at least aAsw1; in the
                            // example, ny becomes 6.
                            for (; ny < aAsw1; ny++)
                                ;
                            // Spreads the rows between the edges, then adds rows until sb fits
                            // sb_max.
                            distance.sb = MathPlus.RoundDown((m_beff - 2 * edgeDistance) / (ny - 1), -1);
                            while (distance.sb > sb_max)
                            {
                                ny += 1;
                                distance.sb = MathPlus.RoundDown((m_beff - 2 * edgeDistance) / (ny - 1), -1);
                            }

                            //check
                            if (this.m_alignment == EAnchorAlignment.Parallel)
                                distance.sb = Math.Min(distance.sb, MathPlus.RoundDown((m_beff - 20) / ny, -1));
                            // Stored so that a_sw_prov, VRds and the rail layout count rows
                            // instead of using the per-area formula.
                            distance.ny = ny;
                        }
                    }
                    else //eigener Stostellenbstand
                    {
                        // Both spacings given, so only the capacity check remains. For a
                        // width-counted grid, Asw is scaled to the whole beff and asx becomes the
                        // row count.
                        distance.sb = this.m_sb;
                        double asw_prov = 1000.0 / distance.sa;
                        double asx = 1000.0 / distance.sb;
                        if (m_SlabWidthOption != ESlabWidthOption.KommaFestlegen)
                        {
                            double edgeDistance = GetEdgeDistance(dA1);
                            distance.ny = MathPlus.RoundDown<int>((m_beff - 2 * edgeDistance) / distance.sb)+1;
                            asx = distance.ny;
                            Asw = Asw * m_beff / 1000.0;
                        }
                        if (asw_prov * asx < Asw - eps)
                            continue;
                    }
                }
                // Keeps a grid only if both spacings lie between sa_min and their upper limits,
                // within eps. This also filters branches that never compared against those limits.
                if (distance.sa >= sa_min - eps && distance.sb >= sa_min - eps && distance.sa <= sa_max + eps && distance.sb <= sb_max + eps)
                    this.distances.Add(distance);
            }
            // Uses AnchorDistance.CompareTo: fewest anchors per m² first, then the smaller
            // diameter.
            this.distances.Sort();

            Reporting.WriteLine();
            Reporting.WriteLine("--- Ankerabstände je Ankerdurchmesser");
            foreach (AnchorDistance anchorDistance in this.distances)
                Reporting.WriteLine(String.Format("da = {0} mm; sa = {1:0} mm; sb = {2:0} mm", anchorDistance.dA, anchorDistance.sa, anchorDistance.sb));

            // Takes the first sorted entry whose diameter flag is set, so the sparsest grid among
            // the enabled diameters is chosen. Example: 12 at 150 x 150 (44.4 per m²) and 16 at
            // 200 x 200 (25 per m²) sort 16 first, and it is taken if m_select16 is set.
            AnchorDistance? suitableDistance = null;
            //wähle den kleinsten Ankerdurchmesser; sortiere bei kleinstem Durchmesser nach kleinstem Bewehrungsquerschnitt sonst maximaler Abstand von links
            for (int i = 0; i < distances.Count; i++)
            {
                if (Math.Abs(distances[i].dA - 10.0) < 0.001 && m_select10)
                {
                    suitableDistance = distances[i];
                    break;
                }
                else if (Math.Abs(distances[i].dA - 12.0) < 0.001 && m_select12)
                {
                    suitableDistance = distances[i];
                    break;
                }
                else if (Math.Abs(distances[i].dA - 14.0) < 0.001 && m_select14)
                {
                    suitableDistance = distances[i];
                    break;
                }
                else if (Math.Abs(distances[i].dA - 16.0) < 0.001 && m_select16)
                {
                    suitableDistance = distances[i];
                    break;
                }
                else if (Math.Abs(distances[i].dA - 18.0) < 0.001 && m_select18)
                {
                    suitableDistance = distances[i];
                    break;
                }
                else if (Math.Abs(distances[i].dA - 20.0) < 0.001 && m_select20)
                {
                    suitableDistance = distances[i];
                    break;
                }
                else if (Math.Abs(distances[i].dA - 24.0) < 0.001 && m_select24)
                {
                    suitableDistance = distances[i];
                    break;
                }
                else if (Math.Abs(distances[i].dA - 25.0) < 0.001 && m_select25)
                {
                    suitableDistance = distances[i];
                    break;
                }
            }
            if (suitableDistance != null)
            {
                m_sa = suitableDistance.Value.sa; m_sb = suitableDistance.Value.sb; m_dA = suitableDistance.Value.dA;
                m_ny = suitableDistance.Value.ny;
                this.m_a_sw_prov = suitableDistance.Value.a_sw_prov;
                // With counted rows, a_sw_prov is a total across beff per metre of length;
                // dividing by beff/1000 gives area per m² again.
                if(m_SlabWidthOption != ESlabWidthOption.KommaFestlegen) m_a_sw_prov /= m_beff / 1000.0;
            }
            else
            {
                // No candidate: spacings, diameter and area are zeroed and error 20 is set, yet
                // the method goes on and returns true.
                m_sa = m_sb = m_dA = m_a_sw_prov = 0;
                m_ny = 0;
                m_ErrorCode = 20;
                Reporting.WriteLine("*** keine Anker gefunden ***");
                Reporting.WriteLine();
            }
            Reporting.WriteLine();
            Reporting.WriteLine("--- gewälter Ankerdurchmesser und Ankerabstände");
            Reporting.WriteLine(String.Format("da = {0} mm; sa = {1:0} mm; sb = {2:0} mm", m_dA, m_sa, m_sb));
            return true;
        }

        /// <summary>
        /// SOLMENIA-Elemente erstellen
        /// </summary>
        private void CreateSOLMENIAElements()
        {
            // Runs only when a diameter was chosen. Along the length, the count is lA/sa + 0.5
            // rounded up, e.g. lA 2000 and sa 150 give 13.83 before rounding.
            List<int> listCounts = new List<int>();
            if (m_dA > 0)
            {
                double sl = m_sa;
                int counts = MathPlus.RoundUp<int>((m_lA / sl + 0.5));
                // Parallel rails run across the width, so count and spacing come from beff and sb.
                // For width-counted grids, m_ny replaces the count unless it is -1.
                if (m_alignment == EAnchorAlignment.Parallel)
                {
                    sl = this.m_sb;
                    counts = MathPlus.RoundDown<int>(beff / sl);
                    if(m_SlabWidthOption != ESlabWidthOption.KommaFestlegen)
                    {
                        double edgeDistance = GetEdgeDistance(this.m_dA);
                        counts = Math.Max(1, MathPlus.Round<int>((m_beff - 2 * edgeDistance) / m_sb)+1);
                        if(m_ny > -1)
                            counts = m_ny;
                    }
                }
                // Splits the total per rail into element counts within m_min_nL and m_max_nL.
                listCounts = this.m_AnchorCountsStrategy.GetAnchorCounts(counts, this.m_min_nL, this.m_max_nL);
                // Total anchors over all elements, passed to the position service below.
                int anketstab = 0;

                Reporting.WriteLine();
                Reporting.WriteLine("--- Elemente");
                for (int j = 0; j < listCounts.Count; j++)
                {
                    // The designation format is SOLRITO-S-dA/ha-count/length, followed by the
                    // spacing chain with half spacings at both ends. Example: dA=12, count 3,
                    // s=200 gives "(100/200/200/100)".
                    string element = String.Format("SOLRITO-S-{0}/{1}-{2}/{3}", m_dA, m_ha, listCounts[j], listCounts[j] * sl);
                    element += String.Format(" ({0:0}", sl / 2.0);
                    // Up to four anchors, every spacing is written out; above four the middle is
                    // condensed. For example, count 6 at 150 gives "(75/5x150/75)" with length
                    // 900.
                    if (listCounts[j] <= 4)
                    {
                        for (int k = 1; k < listCounts[j]; k++)
                            element += String.Format("/{0:0}", sl);
                    }
                    else
                        element += String.Format("/{0}x{1:0}", listCounts[j] - 1, sl);
                    element += String.Format("/{0:0})", sl / 2.0);
                    // m_ElementsOnRail feeds the SumElements summary.
                    m_ElementsOnRail.Add(element);
                    anketstab += listCounts[j];
                    Reporting.WriteLine(element);
                }

                //Stablage erstellen
                if (StudrailPositionService != null)
                {
                    // Plumb: the transverse row count comes from beff/sb, or from m_ny for
                    // width-counted grids.
                    if (m_alignment == EAnchorAlignment.Plumb)
                    {
                        int nz = Math.Max(1,MathPlus.Round<int>(m_beff / m_sb));
                        if(m_SlabWidthOption != ESlabWidthOption.KommaFestlegen)
                        {
                            GetEdgeDistance(this.m_dA);
                            nz = m_ny;
                        }
                        // The right slab creates the position list, and the left slab adds to it.
                        if (!m_isLeftSlab)
                            StudrailPositionService.Create(m_alignment, m_t, m_sa, m_sb, m_lA,m_beff, anketstab, nz);
                        else
                            StudrailPositionService.Add(m_alignment, m_t, m_sa, m_sb, m_lA, m_beff, anketstab, nz);
                    }
                    else if (m_alignment == EAnchorAlignment.Parallel)
                    {
                        // Parallel passes the anchor total for both count arguments.
                        if (!m_isLeftSlab)
                        {
                            StudrailPositionService.Create(m_alignment, m_t, m_sa, m_sb, m_lA, m_beff, anketstab, anketstab);
                        }
                        else
                            StudrailPositionService.Add(m_alignment, m_t, m_sa, m_sb, m_lA, m_beff, anketstab, anketstab);

                        }
                    // Only the first position list is read. Left slabs count positions with X < 0
                    // and right slabs those with X ≥ 0, adding to m_SumElementsCount.
                    if (StudrailPositionService.ListOfStudrailPositions.Count > 0)
                    {
                        m_StudrailPositions = StudrailPositionService.ListOfStudrailPositions[0];
                        if (m_isLeftSlab)
                        {
                            for (int i = 0; i < m_StudrailPositions.PositionList.Count; i++)
                                if (m_StudrailPositions.PositionList[i].InsertPoint.X < 0.0)
                                    m_SumElementsCount++;
                        }
                        else
                        {
                            for (int i = 0; i < m_StudrailPositions.PositionList.Count; i++)
                                if (m_StudrailPositions.PositionList[i].InsertPoint.X >= 0.0)
                                    m_SumElementsCount++;
                        }
                    }
                }
            }
        }


        public override void SetStudAvailable()
        {
            // A flag stays set only if AV[(byte)d] is true, the flag was already set, and dm
            // exceeds the ladder thresholds from SetAnchorDistance. Example: dm 200 keeps 10 to 16
            // and clears 18, 20 and 25.
            m_select10 = AV[(byte)10] && m_select10 && m_dm > 159.99;
            m_select12 = AV[(byte)12] && m_select12 && m_dm > 159.99;
            m_select14 = AV[(byte)14] && m_select14 && m_dm > 159.99;
            m_select16 = AV[(byte)16] && m_select16 && m_dm > 179.99;
            m_select18 = AV[(byte)18] && m_select18 && m_dm > 219.99;
            m_select20 = AV[(byte)20] && m_select20 && m_dm > 259.99;
            m_select25 = AV[(byte)25] && m_select25 && m_dm > 339.99;
        }

        /// <summary>
        /// Berechnung der Plattenelemente
        /// </summary>
        protected override void Calculation()
        {
            // Stops without results when the width query asks for a repeat.
            if (!this.PointLoadSlabWidthNotEqualBPlusDm()) return;

            // Example: z 180, fcd 20, α 45° and beff 1000 give 180 · 0.55 · 20 · 0.5 · 1000 =
            // 990000 N.
            m_VRdc_max = (m_z * m_kc * m_fcd * Math.Sin(m_alphaRAD) * Math.Cos(m_alphaRAD) * m_beff  );
            // Example: m_fsd 434.78 with md_mRd 0.8 gives 0.0021209 · 0.8 ≈ 0.0016967.
            m_Epsilon_v = (m_fsd / m_Es) * m_md_mRd;
            m_kg = Math.Max(48.0 / (16.0 + m_Dmax), 1.0);
            // Example: with dm 200 and kg 1, kd = 1/(1 + 0.33934) ≈ 0.7466.
            m_kd = 1.0 / (1.0 + m_Epsilon_v * m_dm * m_kg);
            // Example: Tau_cd 1.1, dm 200 and beff 1000 give 0.7466 · 1.1 · 200000 ≈ 164250 N.
            m_VRdc = (m_kd * m_Tau_cd * (m_dm* m_beff));

            DoReporting();

            // Exactly one path runs for the three known input types; any other value leaves only
            // the coefficients above.
            switch(m_shearReinforcementInputType)
            {
                case EShearReinforcementInputType.Calculation: Calculation_Aswreq(); break;
                case EShearReinforcementInputType.InputAswReq: Input_Aswreq(); break;
                case EShearReinforcementInputType.InputVd: Input_Vd(); break;
            }
            Reporting.WriteLine();
        }

        /// <summary>
        /// Schubbewehrung a,sw,req berechnen
        /// </summary>
        private void Calculation_Aswreq()
        {
            // End supports and any type not listed use t/3, and intermediate supports use t/2; t
            // 300 gives 100 or 150.
            double t3 = m_t / 3;
            switch (m_SupportType)
            {
                case ESupportType.EndSupport:
                    break;
                case ESupportType.IntermediatesSupports:
                    t3 = m_t / 2;
                    break;
            }
            // First check at t3 + dm/2, e.g. Ad 320000, t3 100, dm 200 and m_DistributedGdQd ·
            // beff 50 give 320000 − 200 · 50 = 310000.
            m_Vd = m_Ad - (t3 + m_dm / 2.0) * m_DistributedGdQd * m_beff;

            if (m_Vd > this.m_VRdc)
            {
                m_IsReinforcementNessessary = true;
                // The anchor design uses the section at t3 + z · cot α instead; z 180 at 45° gives
                // 320000 − 280 · 50 = 306000.
                m_Vd = m_Ad - (t3 + m_z * 1.0 / Math.Tan(m_alphaRAD)) * m_DistributedGdQd * this.m_beff;
                // The limit is checked against the unreduced Ad. Exceeding it ends with error 10,
                // and no anchors are designed.
                if (m_Ad > m_VRdc_max)
                {
                    Reporting.WriteLine();
                    m_ErrorCode = 10;
                    Reporting.WriteLine("*** maximale mögliche Tragfähigkeit überschritten ***");
                    Reporting.WriteLine();
                    return;
                }
                // Example: Vd 306000, z 180, beff 1000 and 45° give 306000 / (180 · 434.78 · 1000)
                // · 10⁶ ≈ 3910, above the minimum of 1000 at fck 30.
                m_req_As_sw_m2 = Math.Max(m_Vd * Math.Tan(m_alphaRAD) / (m_z * m_fsdSOLRITO * m_beff) * 1000000.0, Math.Sqrt(m_fck / 30.0) * 500.0 / m_fskSOLRITO * 1000.0);
                m_min_As_sw_m2 = Math.Sqrt(m_fck / 30.0) * 500.0 / m_fskSOLRITO * 1000.0;
                Reporting.WriteLine();
                Reporting.WriteLine("--- erforderliche Anker-Bewehrung pro m²");
                Reporting.WriteLine(String.Format("req_As_sw_m2 = {0} mm²/m²", m_req_As_sw_m2));
                // Only the error after Get_Stud_ha_ld stops here; error 20 continues.
                if (!SetAnchorDistance(m_req_As_sw_m2))
                    return;
                
                // Per anchor, both terms are the per-m² terms scaled by sa · sb / 10⁶; for
                // example, 3910 at 150 x 150 gives about 88.0 mm².
                m_req_As_sw = Math.Max(m_Vd * m_sa * m_sb * Math.Tan(m_alphaRAD) / (m_z * m_fsdSOLRITO * m_beff)
                    , m_sa * m_sb * Math.Sqrt(m_fck / 30.0) * 500.0 / m_fskSOLRITO * 0.001);
                // Example: 88.0 mm² gives a diameter of about 10.6 mm.
                m_req_dA = Math.Sqrt(4 * m_req_As_sw / Math.PI);

                // Area formula for KommaFestlegen: dA 12, z 180, 45°, sa = sb = 150 and beff 1000
                // give about 393380 N. With counted rows, 7 rows at sa 150 give about 413050 N.
                if (m_SlabWidthOption == ESlabWidthOption.KommaFestlegen)
                    m_VRds = Math.PI / 4.0 *
                        m_dA * m_dA *
                        m_z * m_fsdSOLRITO / (Math.Tan(m_alphaRAD) * m_sa * m_sb) * m_beff;
                else
                    m_VRds = m_ny*Math.PI / 4.0 *
                        m_dA * m_dA *
                        m_z * m_fsdSOLRITO / (Math.Tan(m_alphaRAD) * m_sa );

                Reporting.WriteLine();
                Reporting.WriteLine("--- Bemessungswert des Widerstands der SOLRITO");
                Reporting.WriteLine(String.Format("VRds = {0:0.#} N", m_VRds));

                // Example: Ad 320000 at 45° gives 160000 / 434.78 ≈ 368 mm².
                m_AsVd = 0.5 * m_Ad / (Math.Tan(m_alphaRAD) * m_fsdSOLRITO);
                Reporting.WriteLine();
                Reporting.WriteLine("--- Bewehrung im Zuggurt infolge Querkraft bauseits");
                Reporting.WriteLine(String.Format("AsVd = {0:0.#} mm²", m_AsVd));

                // A line load takes precedence over a point load, which takes precedence over the
                // distributed load alone. Each sets m_lA and the remaining shear at its end.
                if (Math.Abs(m_LineGdQd) > 0.0001)
                {
                    m_lA = m_LineA;
                    // Remaining shear after the distributed load over lA + t3 and the line load
                    // over beff.
                    m_Vda = Math.Abs(m_Ad - this.m_DistributedGdQd * this.m_beff * (m_lA + t3) - this.m_LineGdQd * this.m_beff);
                    m_IsShearReinforcementRequiredOutsideOfTheArea = m_Vda > this.m_VRdc;
                }
                else if (Math.Abs(m_PointGdQd) > 0.0001)
                {
                    m_lA = m_PointA;
                    // Same for a point load, which is subtracted as one force.
                    m_Vda = Math.Abs(m_Ad - m_DistributedGdQd * m_beff * (m_lA + t3) - m_PointGdQd);
                    m_IsShearReinforcementRequiredOutsideOfTheArea = m_Vda > m_VRdc;
                }
                else if (Math.Abs(m_DistributedGdQd) > 0.0001)
                {
                    // Length until the shear falls to m_VRdc, e.g. (306000 − 164250) / 50 ≈ 2835.
                    m_lA = Math.Max(0, (m_Vd - m_VRdc) / (m_DistributedGdQd * this.m_beff));
                    m_Vda = m_VRdc;
                    // The anchored length is capped at 35 h, and the shear beyond it is then
                    // flagged as needing reinforcement.
                    if (m_lA > (35.0 * m_h))
                    {
                        m_lA = 35.0 * m_h;
                        m_Vda = Math.Abs(m_Ad - m_DistributedGdQd * m_beff * (m_lA + t3));
                        m_IsShearReinforcementRequiredOutsideOfTheArea = true;
                    }
                }
                else
                {
                    // With no load given, the full cap applies, the remaining shear is Ad, and the
                    // flag is set.
                    m_lA = 35.0 * m_h;
                    m_Vda = m_Ad;
                    m_IsShearReinforcementRequiredOutsideOfTheArea = true;
                }
                // Runs only after m_lA is final, because the element count along the length
                // depends on it.
                CreateSOLMENIAElements();
            }
            else
            {
                // -1 marks that no anchors are needed; a later SetAnchorDistance call reads it as
                // not given.
                m_sa = m_sb = -1;
                Reporting.WriteLine();
                Reporting.WriteLine("*** Keine Schubbewehrung erforderlich ***");
            }
        }        

        /// <summary>
        /// Schubbewehrung a,sw,req vorgegeben
        /// </summary>
        private void Input_Aswreq()
        {
            // Uses the entered area directly. Vd, AsVd, req_As_sw and m_lA are not recomputed, so
            // the elements use the current m_lA.
            if (m_req_As_sw_m2 > 0)
            {
                m_IsReinforcementNessessary = true;
                // Reported as a result only; the entered area is not raised to it.
                m_min_As_sw_m2 = Math.Sqrt(m_fck / 30.0) * 500.0 / m_fskSOLRITO * 1000.0;
                Reporting.WriteLine();
                Reporting.WriteLine("--- erforderliche Anker-Bewehrung pro m²");
                Reporting.WriteLine(String.Format("req_As_sw_m2 = {0} mm²/m²", m_req_As_sw_m2));
                if (!SetAnchorDistance(m_req_As_sw_m2))
                    return;

                if (m_SlabWidthOption == ESlabWidthOption.KommaFestlegen)
                    m_VRds = Math.PI / 4.0 *
                        m_dA * m_dA *
                        m_z * m_fsdSOLRITO / (Math.Tan(m_alphaRAD) * m_sa * m_sb) * m_beff;
                else
                    m_VRds = m_ny*Math.PI / 4.0 *
                        m_dA * m_dA *
                        m_z * m_fsdSOLRITO / (Math.Tan(m_alphaRAD) * m_sa);

                Reporting.WriteLine();
                Reporting.WriteLine("--- Bemessungswert des Widerstands der SOLRITO");
                Reporting.WriteLine(String.Format("VRds = {0:0.#} N", m_VRds));

                CreateSOLMENIAElements();
            }
            else
            {
                Reporting.WriteLine();
                Reporting.WriteLine("*** Keine Schubbewehrung erforderlich ***");
            }
        }

        /// <summary>
        /// nur ermittele a,sw,req
        /// </summary>
        private void Input_Vd()
        {
            // The support force is taken as the design shear, with no reduction for the
            // distributed load.
            m_Vd = m_Ad;
            if (m_Vd > m_VRdc)
            {
                m_IsReinforcementNessessary = true;
                // Same limit as in Calculation_Aswreq, ending with error 10.
                if (m_Ad > m_VRdc_max)
                {
                    Reporting.WriteLine();
                    m_ErrorCode = 10;
                    Reporting.WriteLine("*** maximale mögliche Tragfähigkeit überschritten ***");
                    Reporting.WriteLine();
                    return;
                }

                m_req_As_sw_m2 = Math.Max(m_Vd * Math.Tan(m_alphaRAD) / (m_z * m_fsdSOLRITO * m_beff) * 1000000.0, Math.Sqrt(m_fck / 30.0) * 500.0 / m_fskSOLRITO * 1000.0);
                m_min_As_sw_m2 = Math.Sqrt(m_fck / 30.0) * 500.0 / m_fskSOLRITO * 1000.0;
                Reporting.WriteLine();
                Reporting.WriteLine("--- erforderliche Anker-Bewehrung pro m²");
                Reporting.WriteLine(String.Format("req_As_sw_m2 = {0} mm²/m²", m_req_As_sw_m2));
                if (!SetAnchorDistance(m_req_As_sw_m2))
                    return;

                m_req_As_sw = Math.Max(m_Vd * m_sa * m_sb * Math.Tan(m_alphaRAD) / (m_z * m_fsdSOLRITO * m_beff)
                    , m_sa * m_sb * Math.Sqrt(m_fck / 30.0) * 500.0 / m_fskSOLRITO * 0.001);
                m_req_dA = Math.Sqrt(4 * m_req_As_sw / Math.PI);

                if (m_SlabWidthOption == ESlabWidthOption.KommaFestlegen)
                    m_VRds = Math.PI / 4.0 *
                        m_dA * m_dA *
                        m_z * m_fsdSOLRITO / (Math.Tan(m_alphaRAD) * m_sa * m_sb) * m_beff;
                else
                    m_VRds = m_ny*Math.PI / 4.0 *
                        m_dA * m_dA *
                        m_z * m_fsdSOLRITO / (Math.Tan(m_alphaRAD) * m_sa);

                Reporting.WriteLine();
                Reporting.WriteLine("--- Bemessungswert des Widerstands der SOLRITO");
                Reporting.WriteLine(String.Format("VRds = {0:0.#} N", m_VRds));

                m_AsVd = 0.5 * m_Ad / (Math.Tan(m_alphaRAD) * m_fsdSOLRITO);
                Reporting.WriteLine();
                Reporting.WriteLine("--- Bewehrung im Zuggurt infolge Querkraft bauseits");
                Reporting.WriteLine(String.Format("AsVd = {0:0.#} mm²", m_AsVd));

                    // Uses the current m_lA, since this path does not derive it.
                    CreateSOLMENIAElements();
            }
            else
            {
                Reporting.WriteLine();
                Reporting.WriteLine("*** Keine Schubbewehrung erforderlich ***");
            }
        }
      
        /// <summary>
        /// Randabstand links und rechts
        /// </summary>
        /// <param name="da"></param>
        /// <returns></returns>
        private double GetEdgeDistance(double da)
        {
            // Distance kept free on each side of the width. It is 50 for Verteilt and 0 for
            // KommaFestlegen; otherwise it comes from a table by the second number of the concrete
            // class and the diameter cast to int. Example: C30/37 with dA 16 gives 170.
            switch(m_SlabWidthOption)
            {
                case ESlabWidthOption.Verteilt: return 50.0;
                case ESlabWidthOption.KommaFestlegen: return 0.0;
                case ESlabWidthOption.EckverankerungMitundOhneHandausdaten:
                default:
                    {
                        // With no match, or an unlisted class or diameter, the result is 310.
                        string pattern = @"C *(\d{2}) *\/ *(\d{2})";
                        Match m = Regex.Match(this.Concrete, pattern);
                        switch (m.Groups[2].Value)
                        {
                            case "25":
                            case "30":
                                switch ((int)da)
                                {
                                    case 10: return 120;
                                    case 12: return 150;
                                    case 14: return 170;
                                    case 16: return 200;
                                    case 18: return 230;
                                    case 20: return 250;
                                    case 25: return 310;
                                }
                                break;
                            case "37":
                                switch ((int)da)
                                {
                                    case 10: return 110;
                                    case 12: return 130;
                                    case 14: return 150;
                                    case 16: return 170;
                                    case 18: return 190;
                                    case 20: return 210;
                                    case 25: return 260;
                                }
                                break;
                            case "45":
                            case "50":
                                switch ((int)da)
                                {
                                    case 10: return 90;
                                    case 12: return 110;
                                    case 14: return 130;
                                    case 16: return 150;
                                    case 18: return 170;
                                    case 20:
                                        return 190;
                                    case 25: return 230;
                                }
                                break;
                            case "55":
                            case "60":
                                switch ((int)da)
                                {
                                    case 10: return 80;
                                    case 12: return 100; 
                                    case 14: return 120;
                                    case 16: return 130;
                                    case 18: return 150;
                                    case 20:
                                        return 170;
                                    case 25: return 210;
                                }
                                break;
                        }
                        return 310;
                    }
            }
        }

        private void DoReporting()
        {
            // VRdc_max is printed under the label "VRdc", m_VRdc as "VRd" and m_Epsilon_v as "kv".
            Reporting.WriteLine();
            Reporting.WriteLine("--- Bemessungswert des Widerstands des Betondruckfeldes");
            Reporting.WriteLine(String.Format("VRdc = {0:0.#} N", m_VRdc_max));

            Reporting.WriteLine();
            Reporting.WriteLine("--- Bemessungswert des Querkraftwiderstands");
            Reporting.WriteLine(String.Format("kv = {0:0.0###}", m_Epsilon_v));
            Reporting.WriteLine(String.Format("kg = {0:0.0###}", m_kg));
            Reporting.WriteLine(String.Format("kd = {0:0.0###}", m_kd));
            Reporting.WriteLine(String.Format("VRd = {0:0.#} N", m_VRdc));
        }



        double ISIA262_2013ResultHDBSValues.kc
        {
            get { return m_kc; }
        }

        double ISIA262_2013ResultHDBSValues.kd
        {
            get { return m_kd; }
        }

        double ISIA262_2013ResultHDBSValues.kg
        {
            get { return m_kg; }
        }

        double ISIA262_2013ResultHDBSValues.Epsilon_v
        {
            get { return m_Epsilon_v; }
        }

        /// <summary>
        /// This class sets 10 for an exceeded compression field, 20 when no anchor grid is found,
        /// and 1000 after the AV check.
        /// </summary>
        int ICalculationErrorResult.ErrorID
        {
            get { return this.m_ErrorCode; }
        }

        double ISIA262_2013ResultHDBSValues.TauCd
        {
            get { return m_Tau_cd; }
        }

        double ISIA262_2013ResultHDBSValues.fcd
        {
            get { return m_fcd; }
        }

        string ISIA262_2013ResultHDBSValues.SumElements
        {
            get
            {
                // Built once from m_ElementsOnRail and cached until Clear. Consecutive equal
                // designations are merged as "Nx…" and joined with " + ", e.g. A, A, B, A gives
                // "2xA + B + A".
                if (this.m_SumElements.Length == 0)
                {
                    for (int i = 0; i < this.m_ElementsOnRail.Count; i++)
                    {
                        string element = this.m_ElementsOnRail[i];
                        int count = 1;
                        for (int j = i + 1; j < this.m_ElementsOnRail.Count; j++)
                            if (element == this.m_ElementsOnRail[j])
                                count += 1;
                            else
                                break;
                        if (count > 1)
                        {
                            element = String.Format("{0}x{1}", count, element);
                            // Skips the entries already merged into the count.
                            i += count - 1;
                        }

                        if (this.m_SumElements.Length > 0)
                            this.m_SumElements += " + ";
                        this.m_SumElements += element;
                    }
                }
                return this.m_SumElements; 
            }
        }

        int ISIA262_2013ResultHDBSValues.SumElementsCount
        {
            // Returns 0 until SumElements has been read with elements present, because only that
            // getter fills the cache; it also returns 0 without rail positions.
            get { return (this.m_SumElements.Length == 0 || this.m_StudrailPositions == null) ? 0 : this.m_SumElementsCount; }
        }

        bool ISIA262_2013ResultHDBSValues.IsShearReinforcementRequiredOutsideOfTheArea
        {
            get { return this.m_IsShearReinforcementRequiredOutsideOfTheArea; }
        }

        double ISIA262_2013ResultHDBSValues.min_As_sw_m2
        {
            get { return m_min_As_sw_m2; }
        }

        /// <summary>
        /// One candidate grid. As a value type, the copies in the list and in suitableDistance are
        /// independent.
        /// </summary>
        private struct AnchorDistance : System.IComparable<AnchorDistance>
        {
            public double sa; public double sb; public double dA;
            public int ny;
            private double m_a_sw_prov;
            public double a_sw_prov
            {
                get
                {
                    // -1 marks a grid whose spacings were never set.
                    if (this.sa == 0 || this.sb == 0) return -1;
                    // Per area, 12 at 200 x 200 gives 25 · 113.1 ≈ 2827. With counted rows, 7 rows
                    // at sa 150 give about 5278 over the whole width.
                    double aAsw = 1000000.0 / (this.sa * this.sb);
                    if(ny > 0)
                        aAsw = 1000.0 / this.sa * ny;
                    return aAsw * (Math.PI / 4.0) * Math.Pow(this.dA, 2.0);
                }
            }
            public override string ToString()
            {
                return String.Format("da = {0} mm; sa = {1:0} mm; sb = {2:0} mm; asw,prov = {3:0}", this.dA, this.sa, this.sb, this.a_sw_prov);
            }
            #region Members of System.IComparable<Distance>
            public int CompareTo(AnchorDistance other)
            {
                // Anchors per m² ascending, with ties broken by the smaller diameter; sorting
                // therefore puts the sparsest grid first.
                double A1 = 1000000.0 / (this.sa * this.sb);
                int result = A1.CompareTo(1000000.0 / (other.sa * other.sb));
                if (result == 0) result = this.dA.CompareTo(other.dA);
                return result;
            }
            #endregion
        }
    }
    #endregion
}
