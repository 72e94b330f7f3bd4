/*
 * Designs the shear anchor reinforcement at a slab support following the SIA 262 formulas, from
 * concrete resistances through anchor spacing to named rail elements. Calculation first derives
 * VRdc_max, kv, kg, kd and VRdc from the geometry and the concrete values set through Concrete and
 * Alpha. It then runs one of three paths chosen by ShearReinforcementInputType, and each path that
 * needs anchors calls SetAnchorDistance and then CreateHDBSElements. All intermediate and result
 * values live in shared fields that those later steps read, so Concrete, Alpha and the geometry
 * properties must be set before Calculation. Failures are reported through m_ErrorCode (1000, 20
 * or 10) and Reporting lines rather than exceptions.
 */
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;

using ASFrame.Extensions;

using SOLRITO.Contracts;
using SOLRITO.Contracts.HDBS;

using SellaVia.Common;
using SellaVia.Math;


namespace SOLRITO.Calculation.Kernel.SOLMENIA
{
    /// <summary>
    /// Klasse zur Berechnung der HDB-S nach SIA 262
    /// 
    /// gibt ErrorCode 1000 im Fallweise zurück
    /// </summary>
    internal class HDBSCalculationSIA262Core : HDBSCalculationCoreBase, ISIA262ResultHDBSValues
    {
        #region ErrorCodes

        // 1000 Fallweise SIA 350.317 gibt -1 zurück (keine Anker möglich)

        #endregion ErrorCodes

        #region Felder

        private double eps = 0.001;
        /// <summary>
        /// fsd
        /// </summary>
        private double m_fsd = 434.7826086956522;
        /// <summary>
        /// fcd
        /// </summary>
        private double m_fcd;
        /// <summary>
        /// kc
        /// </summary>
        private double m_kc = 0.6;
        /// <summary>
        /// Tau_cd
        /// </summary>
        private double m_Tau_cd;
        /// <summary>
        /// Druckfeldneigung
        /// </summary>
        private double m_alpha;
        /// <summary>
        /// Bogenmass der Druckfeldneigung
        /// </summary>
        private double m_alphaRAD;
        /// <summary>
        /// Bemessungswert des max. Widerstands des Betondruckfeldes [N]
        /// </summary>
        private double m_VRdc_max;
        /// <summary>
        /// Bemessungswert des Widerstands der HDB [N]
        /// </summary>
        private double m_VRds;
        /// <summary>
        /// Bemessungswert des Querkraftwiderstands [N]
        /// </summary>
        private double m_VRdc;
        /// <summary>
        /// Auflagerkraft [N]
        /// </summary>
        private double m_Ad;
        /// <summary>
        /// Bemessungswert der Querkraft [N]
        /// </summary>
        private double m_Vd;
        /// <summary>
        /// Querkraft ausserhalb der HDB-S-Elemente  [N]
        /// </summary>
        private double m_Vda;
        /// <summary>
        /// kd
        /// </summary>
        private double m_kd;
        /// <summary>
        /// kv
        /// </summary>
        private double m_kv;
        /// <summary>
        /// kg
        /// </summary>
        private double m_kg;
        /// <summary>
        /// Grösstkorn der Gesteinkörnung
        /// </summary>
        private double m_Dmax;
        /// <summary>
        /// Passed as the lower bound to the anchor count strategy; while it equals 2, the parallel
        /// layouts in SetAnchorDistance raise an odd rail count to the next even number.
        /// </summary>
        private int m_min_nL = 2;
        /// <summary>
        /// Länge des ankerbewehrten Bereichs [mm]
        /// </summary>
        private double m_lA = 2000;
        /// <summary>
        /// Verhältnis des Biegemoments und des Biegewiderstands
        /// </summary>
        private double m_md_mRd;
        /// <summary>
        /// dm
        /// </summary>
        private double m_dm;
        /// <summary>
        /// z
        /// </summary>
        private double m_z;
        /// <summary>
        /// beff
        /// </summary>
        private double m_beff;
        /// <summary>
        /// Abstand der Anker in Längsrichtung [mm]
        /// </summary>
        private double m_sa;
        /// <summary>
        /// Abstand der Anker in Querrichtung [mm]
        /// </summary>
        private double m_sb;
        /// <summary>
        /// t = Auflagerbreite [mm]
        /// </summary>
        private double m_t;
        /// <summary>
        /// m_asw_prov (bei Linienanker von m_sa abhängig)
        /// (noch nicht pro m², wegen LineANker SlabWidthOption None)
        /// </summary>
        private double m_a_sw_prov;
        /// <summary>
        /// erforderliche Querschnittsfläche der Anker pro m²
        /// </summary>
        private double m_req_As_sw_m2;
        /// <summary>
        /// erforderliche Querschnittsfläche der Anker
        /// </summary>
        private double m_req_As_sw;
        /// <summary>
        /// erforderlicher Ankerdurchmesser [mm]
        /// </summary>
        private double m_req_dA;
        /// <summary>
        /// gewählter Ankerdurchmesser [mm]
        /// </summary>
        private double m_dA;
        /// <summary>
        /// Bewehrung im Zuggurt infolge Querkraft bauseits [mm²]
        /// </summary>
        private double m_AsVd;
        /// <summary>
        /// Anzahl Anker pro Schiene
        /// </summary>
        private int m_ny;
        /// <summary>
        /// "sa = sb"?
        /// </summary>
        private bool m_SbLikeSa;
        /// <summary>
        /// Anordnungsstrategie für sgA
        /// </summary>
        private IAnchorCountsStrategy m_AnchorCountsStrategy;
        /// <summary>
        /// Summe der ausgewählten Anker in geestreckter Form
        /// </summary>
        private string m_SumElements;
        /// <summary>
        /// Summe der ausgewählten Anker
        /// </summary>
        private int m_SumElementsCount;
        /// <summary>
        /// Chooses Lambda in Calculation_Aswreq: a third of t for an end support, half of t for
        /// intermediate supports, and a third for any other value.
        /// </summary>
        private ESupportType m_SupportType;
        /// <summary>
        /// Read only by PointLoadSlabWidthNotEqualBPlusDm, where the point load option is one
        /// condition for asking the user about beff.
        /// </summary>
        private ELoadOption m_LoadOption;
        /// <summary>
        /// Selects the branch that Calculation runs, and in InputAswReq mode it also stops Clear
        /// from zeroing m_req_As_sw.
        /// </summary>
        private EShearReinforcementInputType m_shearReinforcementInputType;
        /// <summary>
        /// Set in Calculation_Aswreq when the shear left outside the anchored length lA exceeds
        /// VRdc, or when lA had to be capped at 35 h.
        /// </summary>
        private bool m_IsShearReinforcementRequiredOutsideOfTheArea;
        #endregion Felder


        #region Interface-Implementierung
        /// <summary>
        /// kc
        /// </summary>
        double ISIA262ResultHDBSValues.kc => m_kc;
        /// <summary>
        /// kd
        /// </summary>
        double ISIA262ResultHDBSValues.kd => m_kd;
        /// <summary>
        /// kg
        /// </summary>
        double ISIA262ResultHDBSValues.kg => m_kg;
        /// <summary>
        /// kv
        /// </summary>
        double ISIA262ResultHDBSValues.kv => m_kv;
        /// <summary>
        /// Fehlercode
        /// </summary>
        int ICalculationErrorResult.ErrorID => m_ErrorCode;
        /// <summary>
        /// Tau_cd
        /// </summary>
        double ISIA262ResultHDBSValues.TauCd => m_Tau_cd;
        /// <summary>
        /// fcd
        /// </summary>
        double ISIA262ResultHDBSValues.fcd => m_fcd;
        /// <summary>
        /// Summe der ausgewählten Anker in gestreckter Form
        /// </summary>
        string ISIA262ResultHDBSValues.SumElements
        {
            // Builds the text once from m_ElementsOnRail and caches it in m_SumElements; Clear
            // empties the cache so the next read rebuilds it, and an empty element list leaves it
            // empty.
            get
            {
                if (m_SumElements.Length == 0)
                {
                    // Runs of equal adjacent names collapse into one entry with a count, e.g.
                    // ["A", "A", "B"] gives "2xA + B"; equal names that are not adjacent stay
                    // separate.
                    for (int ix = 0; ix <= m_ElementsOnRail.Count - 1; ix++)
                    {
                        string item = m_ElementsOnRail[ix];
                        var n = 1;
                        // Counts how many following entries repeat the current one, stopping at
                        // the first different name.
                        for (int ixx = ix + 1; ixx <= m_ElementsOnRail.Count - 1; ixx++)
                        {
                            if (item != m_ElementsOnRail[ixx])
                                break;
                            else
                                n++;
                        }
                        if (n > 1)
                        {
                            item = $"{n}x{item}";
                            // Moves the index past the repeated entries so the run is emitted only
                            // once.
                            ix += n - 1;
                        }
                        if (m_SumElements.Length > 0)
                            m_SumElements += " + ";
                        m_SumElements += item;
                    }
                }
                return m_SumElements;
            }
        }
        /// <summary>
        /// Summe der ausgewählten Anker
        /// </summary>
        int ISIA262ResultHDBSValues.SumElementsCount
        {
            get
            {
                // m_SumElements is filled only by the SumElements getter, so this returns 0 until
                // SumElements has been read once and CreateHDBSElements has found stud rail
                // positions.
                if (m_SumElements.Length == 0 || m_StudrailPositions is null)
                    return 0;

                return m_SumElementsCount;
            }
        }
        /// <summary>
        /// Abhebenachweis  (z.B. Punktlast im Bereich der Verankerung)
        /// </summary>
        bool ISIA262ResultHDBSValues.IsShearReinforcementRequiredOutsideOfTheArea => m_IsShearReinforcementRequiredOutsideOfTheArea;
        #endregion Interface-Implementierung


        /// <summary>
        ///  Struktur für Ankerabstand
        /// </summary>
        private struct AnchorDistance : System.IComparable<AnchorDistance>
        {
            /// <summary>
            /// Spacing along the rail in mm, used together with sb as the grid of one anchor.
            /// </summary>
            public double sa;
            /// <summary>
            /// Spacing across the rails in mm.
            /// </summary>
            public double sb;
            public double dA;
            /// <summary>
            /// Number of rails across beff; SetAnchorDistance starts it at -1, and a value of zero
            /// or less makes a_sw_prov use the per-area grid formula.
            /// </summary>
            public int ny;

            /// <summary>
            /// Provided anchor area: without a rail count it is anchors per m² (1e6 / (sa * sb))
            /// times one anchor area, e.g. dA 12, sa = sb = 200 gives 25 × 113.1 ≈ 2827 mm²/m²;
            /// with ny rails it is anchors per metre of length (1000 / sa × ny) times one anchor
            /// area, so sa 200 with ny 5 also gives 25 × 113.1 ≈ 2827 mm² per metre.
            /// </summary>
            public double a_sw_prov
            {
                get
                {
                    // A zero spacing would divide by zero, so -1 is returned instead.
                    if (sa == 0 || sb == 0)
                        return -1;

                    double val = 1000000 / (sa * sb);
                    if (ny > 0)
                        val = 1000 / sa * ny;

                    return val * System.Math.PI / 4 * System.Math.Pow(dA, 2);
                }
            }

            private double m_a_sw_prov;


            public override string ToString()
            {
                // Used for report output; a_sw_prov is printed rounded to whole units.
                return $"da = {dA} mm; sa = {sa:0} mm; sb = {sb:0} mm; asw,prov = {a_sw_prov:0}";
            }

            /// <summary>
            /// Orders candidates by anchors per m² ascending and then by diameter, e.g. a 200 × 200
            /// grid (25 per m²) sorts before 150 × 200 (about 33 per m²); after Sort the first
            /// enabled candidate is therefore the sparsest grid.
            /// </summary>
            public int CompareTo(AnchorDistance other)
            {
                var val = (1000000 / (sa * sb)).CompareTo(1000000 / (other.sa * other.sb));
                if (val == 0)
                    val = dA.CompareTo(other.dA);

                return val;
            }
        }


        /// <summary>
        /// Candidate spacings collected by SetAnchorDistance for each diameter that passes the
        /// checks; Clear empties it, otherwise candidates from earlier runs would stay in the list.
        /// </summary>
        private List<AnchorDistance> distances = new List<AnchorDistance>();


        public HDBSCalculationSIA262Core(IApplicationService serviceContainer, System.IServiceProvider serviceProvider, bool isLeftSlab)
            : base(serviceContainer, serviceProvider, isLeftSlab)
        {
            // The uniform strategy splits the anchor count along a rail into element sizes in
            // CreateHDBSElements.
            m_AnchorCountsStrategy = new Strategies.UniformlyAnchorCountsStrategy();
        }

        #region Properties

        /// <summary>
        /// Schubbewehrung a,sw,req berechnen oder eingeben
        /// </summary>
        [System.ComponentModel.Description("Schubbewehtung a,sw,req berechnen oder eingeben")]
        public EShearReinforcementInputType ShearReinforcementInputType { set { m_shearReinforcementInputType = value; } get { return m_shearReinforcementInputType; } }
        /// <summary>
        /// Linien- oder Punktlast
        /// </summary>
        [System.ComponentModel.Description("Lastoption Linien- oder Punktlast")]
        public ELoadOption LoadOption { set { m_LoadOption = value; } get { return m_LoadOption; } }
        /// <summary>
        /// Auflagertyp
        /// </summary>
        [System.ComponentModel.Description("rechn. Auflager und Auflagertyp")]
        public ESupportType SupportType { set { m_SupportType = value; } get { return m_SupportType; } }

        /// <summary>
        /// lA (von Punktlast oder Frontanker (F) und gedrückte Dübelleiste)
        /// </summary>
        [System.ComponentModel.Description("Länge des ankerbewehrten Bereichs")]
        public double lA { get { return m_lA; } set { m_lA = value; } }


        /// <summary>
        /// der Betonsorte zugewiesenen Kennwerten
        /// </summary>
        public override string Concrete
        {
            get { return base.Concrete; }
            set
            {
                // The base class stores the name; this setter then derives fcd and Tau_cd from the
                // second number of the class name.
                base.Concrete = value;
                string pattern = @"C *(\d{2}) *\/ *(\d{2})";
                // Group 2 is the second two-digit number, e.g. "C 30/37" gives "37", which sets
                // fcd = 20 and Tau_cd = 1.1; a name that does not match or a class not listed
                // leaves fcd and Tau_cd at their previous values.
                switch (Regex.Match(Concrete, pattern).Groups[2].Value)
                {
                    #region
                    case "25": m_fcd = 13.5; m_Tau_cd = 0.9; break;
                    case "30": m_fcd = 16.5; m_Tau_cd = 1.0; break;
                    case "37": m_fcd = 20; m_Tau_cd = 1.1; break;
                    case "45": m_fcd = 22; m_Tau_cd = 1.2; break;
                    case "50": m_fcd = 24; m_Tau_cd = 1.25; break;
                    case "55": m_fcd = 26; m_Tau_cd = 1.35; break;
                    case "60": m_fcd = 28; m_Tau_cd = 1.4; break;
                        #endregion
                }
            }
        }

        /// <summary>
        /// md_mRd
        /// </summary>
        [System.ComponentModel.Description("Verhältnis des Biegemoments und des Biegewiderstands")]
        public double md_mRd { get { return m_md_mRd; } set { m_md_mRd = value; } }

        /// <summary>
        /// VRdc_max
        /// </summary>
        [System.ComponentModel.Description("Bemessungswert des max. Widerstands des Betondruckfeldes [N]")]
        public double VRdc_max => m_VRdc_max;
        /// <summary>
        /// Vd
        /// </summary>
        [System.ComponentModel.Description("Bemessungswert der Querkraft [N]")]
        public double Vd => m_Vd;
        /// <summary>
        /// Vda
        /// </summary>
        [System.ComponentModel.Description("Querkraft außerhalb der HDB-S-Elemente [N]")]
        public double Vda => m_Vda;
        /// <summary>
        /// VRdc
        /// </summary>
        [System.ComponentModel.Description("Bemessungswert des Querkraftwiderstands [N]")]
        public double VRdc => m_VRdc;
        /// <summary>
        /// VRds
        /// </summary>
        [System.ComponentModel.Description("Bemessungswert des Widerstands der HDB [N]")]
        public double VRds => m_VRds;

        /// <summary>
        /// req_As_sw
        /// </summary>
        [System.ComponentModel.Description("erforderliche Querschnittsfläche der Anker [mm²]")]
        public double req_As_sw
        {
            get { return m_req_As_sw; }
            set { m_req_As_sw = value; }
        }
        /// <summary>
        /// req_As_sw_m2
        /// </summary>
        [System.ComponentModel.Description("erforderliche Querschnittsfläche der Anker [mm²/m²]")]
        public double req_As_sw_m2 { get { return m_req_As_sw_m2; } set { m_req_As_sw_m2 = value; } }
        /// <summary>
        /// AsVd
        /// </summary>
        [System.ComponentModel.Description("Bewehrung im Zuggurt infolge Querkraft bauseits [mm²]")]
        public double AsVd => m_AsVd;
        /// <summary>
        /// req_dA
        /// </summary>
        [System.ComponentModel.Description("erforderlicher Ankerdurchmesser [mm]")]
        public double req_dA => m_req_dA;
        /// <summary>
        /// dA
        /// </summary>
        [System.ComponentModel.Description("Ankerdurchmesser [mm]")]
        public double dA => m_dA;
        /// <summary>
        /// a_sw_prov
        /// </summary>
        [System.ComponentModel.Description("vorhandene Bewehrung (mm²/m²) bzw. (mm²)")]
        public double a_sw_prov => m_a_sw_prov;
        /// <summary>
        /// kd
        /// </summary>
        [System.ComponentModel.Description("Beiwert zur Bestimmung des Querkraftwiderstandes von Platten")]
        public double kd => m_kd;
        /// <summary>
        /// kv
        /// </summary>
        [System.ComponentModel.Description("Beiwert zur Berücksichtigung der Verformung")]
        public double kv => m_kv;
        /// <summary>
        /// kg
        /// </summary>
        [System.ComponentModel.Description("Beiwert zur Berücksichtigung des Grösskorndurchmessers")]
        public double kg => m_kg;


        /// <summary>
        /// Dmax
        /// </summary>
        [System.ComponentModel.Description("Grösstkorn der Gesteinskörnung  [mm]")]
        public double Dmax { get { return m_Dmax; } set { m_Dmax = value; } }
        /// <summary>
        /// Ankerabstand a_s in Längsrichtung
        /// </summary>
        [System.ComponentModel.Description("Ankerabstand in Längsrichtung [mm]")]
        public double sa { get { return m_sa; } set { m_sa = value; } }
        /// <summary>
        /// Ankerabstand a_s in Querrichtung
        /// </summary>
        [System.ComponentModel.Description("Ankerabstand in Querrichtung [mm]")]
        public double sb { get { return m_sb; } set { m_sb = value; } }
        /// <summary>
        /// Auflagerkraft
        /// </summary>
        [System.ComponentModel.Description("Auflagerkraft [N]")]
        public double Ad { get { return m_Ad; } set { m_Ad = value; } }
        /// <summary>
        /// mitwirkende Plattenbreite (abhängig vom Anker und von lA
        /// </summary>
        [System.ComponentModel.Description("mitwirkende Plattenbreite [mm]")]
        public double beff { get { return m_beff; } set { m_beff = value; } }
        /// <summary>
        /// alpha
        /// </summary>
        [System.ComponentModel.Description("Druckfeldneigung [°]")]
        public double Alpha
        {
            get { return m_alpha; }
            set
            {
                m_alpha = value;
                // All calculations read m_alphaRAD, so the angle must be set through this property
                // for the radian value to stay in step.
                m_alphaRAD = m_alpha * System.Math.PI / 180;
            }
        }
        /// <summary>
        /// dm
        /// </summary>
        [System.ComponentModel.Description("mittlere statische Nutzhöhe [mm]")]
        public double dm { get { return m_dm; } set { m_dm = value; } }
        /// <summary>
        /// z
        /// </summary>
        [System.ComponentModel.Description("Hebelarm der inneren Kräfte [mm]")]
        public double z { get { return m_z; } set { m_z = value; } }
        /// <summary>
        /// t
        /// </summary>
        [System.ComponentModel.Description("Auflagerbreite [mm]")]
        public double t { get { return m_t; } set { m_t = value; } }
        /// <summary>
        /// "sa = sb"?
        /// </summary>
        [System.ComponentModel.Description("sb = sa")]
        public bool SbLikeSa { get { return m_SbLikeSa; } set { m_SbLikeSa = value; } }

        #endregion Properties


        #region Methoden

        /// <summary>
        /// Leert alle Felder
        /// </summary>
        public override void Clear()
        {
            // Resets results between runs; m_sa, m_sb, m_ny, m_a_sw_prov and m_req_As_sw_m2 are
            // not reset here, and SetAnchorDistance treats a positive m_sa or m_sb as a fixed
            // spacing.
            base.Clear();

            // Without this, candidates from a previous run would still be in the list when
            // SetAnchorDistance sorts and selects.
            distances.Clear();

            // Result-Felder
            m_VRdc_max = 0;
            m_VRds = 0;
            m_VRdc = 0;
            m_Vda = 0;
            m_kd = 0;
            m_kv = 0;
            m_kg = 0;
            // kc is a fixed factor, so it is restored rather than zeroed.
            m_kc = 0.6;

            // In InputAswReq mode the required area is a user input, so it is kept.
            if (m_shearReinforcementInputType != EShearReinforcementInputType.InputAswReq)
                m_req_As_sw = 0;
            m_req_dA = 0;
            m_dA = 0;
            m_AsVd = 0;

            // Summe der ausgewählten Anker in geestreckter Form
            m_SumElements = string.Empty;
            // Summe der ausgewählten Anker
            m_SumElementsCount = 0;

            // Abhebenachweis  (z.B. Punktlast im Bereich der Verankerung)
            m_IsShearReinforcementRequiredOutsideOfTheArea = false;
        }


        /// <summary>
        /// Abfrage, ob beff <> B+dm ist
        /// </summary>
        /// <returns></returns>
        private bool PointLoadSlabWidthNotEqualBPlusDm()
        {
            // Asks only when the area is calculated, a point load is present, results are not
            // being written back and beff differs from PointB + dm by more than 0.001, e.g. beff
            // 1200 against 800 + 250 = 1050.
            if (m_shearReinforcementInputType == EShearReinforcementInputType.Calculation &&
                m_LoadOption == ELoadOption.PointLoad &&
                System.Math.Abs(m_PointGdQd) >= 0.001 &&
                !m_isDataWritingBack &&
                System.Math.Abs(m_beff - (m_PointB + m_dm)) > 0.001)
            {
                var req = new ParameterRequest<YesNoRequest>(nameof(PointLoadSlabWidthNotEqualBPlusDm), YesNoRequest.Unknown);
                req.Params.Add("beff", m_beff);
                req.Params.Add("beff+dm", m_PointB + m_dm);
                OnRequesting(req);
                // Unknown sets m_isRepeated and returns false, which makes Calculation stop; No
                // clears m_isRepeated and continues; any other answer continues and leaves
                // m_isRepeated unchanged.
                switch (req.Answer)
                {
                    case YesNoRequest.Unknown:
                        m_isRepeated = true;
                        return false;
                    case YesNoRequest.No:
                        m_isRepeated = false;
                        return true;
                    default:
                        return true;
                }
            }
            else
                return true;
        }


        /// <summary>
        /// Auswahl der Anker
        /// </summary>
        /// <param name="req_As_sw_m2"></param>
        /// <returns>OK = true, Fallweise = false</returns>
        private bool SetAnchorDistance(double req_As_sw_m2)
        {
            // Largest allowed anchor diameter, e.g. h = 250 gives 4 × √25 = 20 mm, so 25 mm is
            // never tried for that slab.
            double max_dA = 4 * System.Math.Sqrt(m_h / 10);
            // Transverse spacing is capped at 400 mm or beff / 1.5, e.g. beff 450 gives 300 mm and
            // beff 1000 gives 400 mm.
            double max_sb = System.Math.Min(400, beff / 1.5);
            Reporting.WriteLine();
            Reporting.WriteLine("--- max Ankerdurchmesser und max. Ankerabstand");
            Reporting.WriteLine($"maxdA = {max_dA:0.###} mm");
            Reporting.WriteLine($"sb_max = {max_sb:0.#} mm");

            // Fills the anchor data in AV; any error number there ends the search with code 1000
            // before any candidate is built.
            Get_Stud_ha_ld();
            if (AV.ErrorNr > 0)
            {
                m_ErrorCode = 1000; // Fallweise  SIA 350.317 gibt -1 zurück (keine Anker möglich)
                return false;
            }

            // With two rails per width, each rail gets at most half of beff less 40 mm, e.g. beff
            // 600 limits sb to 280 mm.
            if (m_alignment == EAnchorAlignment.Parallel)
            {
                // With parallel alignment, each rail may use at most half of beff less 2 x 20 mm.
                max_sb = System.Math.Min((m_beff - 40) / 2, max_sb);
            }

            // Tries 10, 12, 14, 16, 18, 20 and then 25 mm: the step to 22 is replaced by 25, and
            // the next step to 27 ends the loop.
            for (int dA = 10; dA <= 22; dA += 2)
            {
                if (dA == 22)
                    dA = 25;

                // The tolerance keeps rounding noise from rejecting a diameter equal to max_dA;
                // larger diameters are all skipped because the sequence only grows.
                if (dA > max_dA + 0.0001)
                    break;

                // Longitudinal spacing is capped by dm / tan(alpha) and 25 dA, e.g. dm 250 at 45°
                // with dA 12 gives min(250, 300) = 250 mm.
                double max_sa = System.Math.Min(m_dm / System.Math.Tan(m_alphaRAD), 25 * dA);
                Reporting.WriteLine($"sa_max (dA = {dA}) = {max_sa:0.#} mm");

                // Here req_As_sw is the area of a single anchor of this diameter, so AnkerAsMin is
                // the number of anchors needed per m², e.g. 1500 / 113.1 ≈ 13.3 for dA 12.
                double req_As_sw = System.Math.PI / 4 * System.Math.Pow(dA, 2);
                double AnkerAsMin = req_As_sw_m2 / req_As_sw;
                // ny = -1 marks a grid without a rail count, so a_sw_prov uses the per-area
                // formula unless a branch below sets ny.
                AnchorDistance distance = new AnchorDistance { dA = dA, ny = -1 };

                // Lower bound for both spacings, checked in the final filter, e.g. 72 mm for dA
                // 12.
                double min_s = 6 * dA;

                // A spacing of zero or less means it is to be computed; the outer branch computes
                // sa, the else branch keeps the given sa and only derives or checks sb.
                if (m_sa <= 0)
                {
                    if (m_SbLikeSa)
                    {
                        if (m_SlabWidthOption != ESlabWidthOption.None)
                        {
                            double edge = GetEdgeDistance(dA);
                            // Starts with the number of rails a square grid would need across
                            // beff, e.g. beff 1000 and 13.3 anchors per m² give a spacing of about
                            // 274 mm and n = 4; with a 50 mm edge the spacing becomes about (1000
                            // - 100) / 3 = 300 before RoundDown(-1).
                            int n = MathPlus.RoundUp<int>((m_beff) / (1000 / System.Math.Sqrt(AnkerAsMin)));
                            distance.sb = ((m_beff - 2 * edge) / (n - 1)).RoundDown(-1);
                            distance.sa = distance.sb;

                            double anzW = 1000 / distance.sa;
                            // Because && binds tighter than ||, rails are added while sb exceeds
                            // max_sb, or while anchors per metre times rails fall short of the
                            // required count over beff and sb is still above min_s.
                            while (distance.sb > max_sb || anzW * n < (m_beff / 1000) * AnkerAsMin - eps && distance.sb > min_s)
                            {
                                n++;
                                distance.sb = ((m_beff - 2 * edge) / (n - 1)).RoundDown(-1);
                                distance.sa = distance.sb;
                                anzW = 1000 / distance.sa;
                            }
                            distance.sa = distance.sb;
                            distance.ny = n;

                            anzW = 1000 / distance.sa;
                            // If the loop stopped at min_s and the count is still short, this
                            // diameter is dropped.
                            if (anzW * n < (m_beff / 1000) * AnkerAsMin - eps)
                                continue;
                        }
                        else
                        {
                            // Without a slab width the square grid spacing is 1000 / √N, capped by
                            // both maxima, e.g. N = 13.3 gives about 274 mm, so sa = sb near 270.
                            distance.sa = System.Math.Min(System.Math.Min(1000 / System.Math.Sqrt(AnkerAsMin), max_sa), max_sb).RoundDown(-1);
                            distance.sb = distance.sa;
                        }
                    }
                    else if (m_sb <= 0)
                    {
                        distance.sb = max_sb.RoundDown(-1);
                        if (m_SlabWidthOption == ESlabWidthOption.None)
                        {
                            // Using N / 2 makes sb twice sa: sb = 1000 / √(N / 2) and sa = 1000 /
                            // √(2N), e.g. N = 13.3 gives about 388 mm and 194 mm.
                            distance.sb = System.Math.Min(max_sb, 1000 / System.Math.Sqrt(AnkerAsMin / 2)).RoundDown(-1);

                            double anzW = 1000 / distance.sb;
                            double a_sb = AnkerAsMin / anzW;
                            distance.sa = (1000 / a_sb).RoundDown(-1);
                            // If sa is too large it is set to max_sa and sb is narrowed to keep
                            // the anchor density; the diameter is dropped when max_sa is already
                            // below min_s.
                            if (distance.sa > max_sa)
                            {
                                if (max_sa < min_s)
                                    continue;

                                distance.sa = max_sa.RoundDown(-1);
                                a_sb = 1000 / distance.sa;
                                anzW = AnkerAsMin / a_sb;
                                distance.sb = (System.Math.Min(max_sb, 1000 / (anzW))).RoundDown(-1);
                            }
                            // A spacing below 6 dA is raised to that minimum and sb is recomputed
                            // from the density that remains needed.
                            if (distance.sa < min_s)
                            {
                                distance.sa = min_s.RoundUp(-1);
                                a_sb = 1000 / distance.sa;
                                anzW = AnkerAsMin / a_sb;
                                distance.sb = (System.Math.Min(max_sb, 1000 / (anzW))).RoundDown(-1);
                            }

                        }
                        else
                        {
                            double edge = GetEdgeDistance(dA);

                            // First guess for the rail spacing, then the rail count n across beff
                            // is derived and the spacing is spread between the two edge distances.
                            distance.sb = (1000 / System.Math.Sqrt(AnkerAsMin / 2)).RoundDown(-1);
                            //auf ganze Schienenanzahl runden
                            int n = MathPlus.RoundUp<int>((m_beff) / (distance.sb));
                            distance.sb = ((m_beff - 2 * edge) / (n - 1)).RoundDown(-1); // -20
                            // Adds rails until the spacing between the edge zones is at most
                            // max_sb.
                            while (distance.sb > max_sb)
                            {
                                n += 1;
                                distance.sb = ((m_beff - 2 * edge) / (n - 1)).RoundDown(-1); // -20
                            }
                            // With parallel alignment and at least two rails, n is made even.
                            if (m_alignment == EAnchorAlignment.Parallel && m_min_nL == 2)
                                if (n % 2 == 1)
                                    n += 1;
                            // With parallel alignment, the n rails must fit within beff less 2 x 20 mm.
                            if (m_alignment == EAnchorAlignment.Parallel && n * distance.sb > m_beff - 40)//  [SIA 262, 4.4.4.2 Allgemein]
                                distance.sb = ((m_beff - 40) / n).RoundDown(-1);

                            // Anchors needed per metre on each of the n rails, e.g. N = 13.3, beff
                            // 1000 and n = 4 give 3.3, so sa ≈ 300 mm.
                            double a_sb = AnkerAsMin * (m_beff / 1000) / n;
                            // sa is capped at max_sa only for dA 10 or when m_IsdAauto is false;
                            // an uncapped sa above max_sa is later rejected by the final filter.
                            if (dA == 10 || !m_IsdAauto)
                                distance.sa = (System.Math.Min(1000 / a_sb, max_sa)).RoundDown(-1);
                            else
                                distance.sa = (1000 / a_sb).RoundDown(-1);
                            distance.ny = n;
                        }
                    }
                    else
                    {
                        // sb is given; anzW is rails per metre and a_sb is anchors per metre
                        // needed on each rail.
                        distance.sb = m_sb;
                        double anzW = 1000 / distance.sb;
                        double a_sb = AnkerAsMin / anzW;

                        if (m_SlabWidthOption != ESlabWidthOption.None)
                        {
                            double edge = GetEdgeDistance(dA);
                            // Rails that fit between the edge zones, e.g. beff 1000, edge 50 and
                            // sb 200 give 4 + 1 = 5 rails; a_sb is then the per rail share of the
                            // anchors needed over beff.
                            distance.ny = (MathPlus.RoundDown<int>((m_beff - 2 * edge) / (m_sb)) + 1);
                            a_sb = (m_beff / 1000) * AnkerAsMin / distance.ny;

                            //1. und 2. Ankerreihe (gerade n)
                            if (m_alignment == EAnchorAlignment.Parallel && m_min_nL == 2)
                                if (distance.ny % 2 == 1)
                                    distance.ny += 1;

                            // #7598  20126-12-03 (korrigiert auf bestehendes)
                            // #6249: Anker dürfen bei "Anordnung 2" horizontal nicht weiter als 20mm vom Rand weg sein
                            if (m_alignment == EAnchorAlignment.Parallel && distance.ny * distance.sb > m_beff - 40)  // 2x20 
                            {
                                // #8194 // letzte gerade ny-Reihe, die an die 20mm-Bedingung passt
                                if (distance.ny - 1 >= anzW && (distance.ny - 1) * distance.sb <= m_beff - 40 && !(m_min_nL == 2 && distance.ny % 2 == 0))
                                    distance.ny--;
                                else
                                    continue;
                            }
                        }

                        // The spacing along each rail comes from its share of anchors per metre,
                        // capped at max_sa.
                        distance.sa = (System.Math.Min(1000 / a_sb, max_sa)).RoundDown(-1);
                    }
                }
                else
                {
                    // sa is given; the branches below derive or check sb against the required
                    // anchor count.
                    distance.sa = m_sa;

                    if (m_SbLikeSa)
                    {
                        distance.sb = distance.sa;
                        double anzW1 = 1000 / distance.sa;
                        double anzW2 = 1000 / distance.sb;

                        if (m_SlabWidthOption != ESlabWidthOption.None)
                        {
                            double edge = GetEdgeDistance(dA);
                            // Rails that fit between the edge zones; for parallel layouts the
                            // reserved width is the larger of both edge distances and sa + 20 mm.
                            distance.ny = (MathPlus.RoundDown<int>((m_beff - 2 * edge) / distance.sb) + 1);
                            // With parallel alignment, the reserved width is at least sa + 20 mm instead
                            // of the two edge distances.
                            if (m_alignment == EAnchorAlignment.Parallel)
                                distance.ny = (MathPlus.RoundDown<int>((m_beff - System.Math.Max(2 * edge, m_sa + 20)) / distance.sb) + 1);

                            anzW2 = distance.ny;
                            // Anchors per metre along the rail times rail count must reach the
                            // count needed over beff, within eps, or the diameter is dropped.
                            if (anzW1 * anzW2 < (m_beff / 1000) * AnkerAsMin - eps)
                                continue;
                        }
                        else
                        {
                            // Without a slab width, anchors per m² of the square grid, (1000 /
                            // sa)², must reach N.
                            if (anzW1 * anzW2 < AnkerAsMin - eps)
                                continue;
                        }
                    }
                    else if (m_sb <= 0)
                    {
                        // With sa fixed, a_sb is the number of rails per metre needed, and sb is
                        // its inverse capped at max_sb.
                        double anzW = 1000 / distance.sa;
                        double a_sb = AnkerAsMin / anzW;
                        distance.sb = System.Math.Min(1000 / a_sb, max_sb).RoundDown(-1);

                        if (m_SlabWidthOption != ESlabWidthOption.None)
                        {
                            // With a slab width, a_sb becomes the number of rails needed across
                            // beff, and sb first spreads them over the full beff.
                            a_sb = m_beff / 1000 * AnkerAsMin / anzW;
                            distance.sb = (m_beff / a_sb).RoundDown(-1);

                            double edge = GetEdgeDistance(dA);
                            int n = MathPlus.RoundDown<int>((m_beff - 2 * edge) / distance.sb) + 1;

                            // Ensures at least the required number of rails before the spacing is
                            // respread between the edge zones.
                            while (n < a_sb)
                                n++;

                            distance.sb = ((m_beff - 2.0 * edge) / (n - 1.0)).RoundDown(-1);
                            while (distance.sb > max_sb)
                            {
                                n++;
                                distance.sb = ((m_beff - 2.0 * edge) / (n - 1.0)).RoundDown(-1);
                            }

                            // For parallel layouts sb is also capped so n rails fit within beff
                            // less 20 mm.
                            if (m_alignment == EAnchorAlignment.Parallel)
                                distance.sb = System.Math.Min(distance.sb, ((m_beff - 2 * 10) / n).RoundDown(-1));

                            distance.ny = n;
                        }
                    }
                    else
                    {
                        distance.sb = m_sb;
                        double anzW1 = 1000 / distance.sa;
                        double anzW2 = 1000 / distance.sb;

                        if (m_SlabWidthOption != ESlabWidthOption.None)
                        {
                            double edge = GetEdgeDistance(dA);
                            distance.ny = (MathPlus.RoundDown<int>((m_beff - 2 * edge) / distance.sb) + 1);
                            anzW2 = distance.ny;

                            // Only this iteration's copy is scaled; AnkerAsMin is recomputed from
                            // req_As_sw_m2 for the next diameter.
                            AnkerAsMin = AnkerAsMin * m_beff / 1000;
                        }

                        if (anzW1 * anzW2 < AnkerAsMin - eps)
                            continue;
                    }
                }

                // Keeps a candidate only if both spacings lie between 6 dA and their maxima,
                // within eps; rejected candidates leave no trace in the report.
                if (distance.sa >= min_s - eps && distance.sb >= min_s - eps &&
                    distance.sa <= max_sa + eps && distance.sb <= max_sb + eps)
                    distances.Add(distance);
            }

            // After sorting, the report lists every candidate from the sparsest grid upward.
            distances.Sort();
            Reporting.WriteLine();
            Reporting.WriteLine("--- Ankerabstände je Ankerdurchmesser");
            foreach (AnchorDistance item in distances)
            {
                Reporting.WriteLine($"da = {item.dA} mm; sa = {item.sa:0} mm; sb = {item.sb:0} mm");
            }

            AnchorDistance? AnchorRailAbstand = null;
            // Takes the first candidate whose diameter is still enabled by the m_select flags that
            // SetStudAvailable narrows; from the sorted order this is the sparsest usable grid.
            for (int ix = 0; ix < distances.Count; ix++)
            {
                if (System.Math.Abs(distances[ix].dA - 10) < 0.001 && m_select10)
                {
                    AnchorRailAbstand = distances[ix];
                    break;
                }
                if (System.Math.Abs(distances[ix].dA - 12) < 0.001 && m_select12)
                {
                    AnchorRailAbstand = distances[ix];
                    break;
                }
                if (System.Math.Abs(distances[ix].dA - 14) < 0.001 && m_select14)
                {
                    AnchorRailAbstand = distances[ix];
                    break;
                }
                if (System.Math.Abs(distances[ix].dA - 16) < 0.001 && m_select16)
                {
                    AnchorRailAbstand = distances[ix];
                    break;
                }
                if (System.Math.Abs(distances[ix].dA - 18) < 0.001 && m_select18)
                {
                    AnchorRailAbstand = distances[ix];
                    break;
                }
                if (System.Math.Abs(distances[ix].dA - 20) < 0.001 && m_select20)
                {
                    AnchorRailAbstand = distances[ix];
                    break;
                }
                if (System.Math.Abs(distances[ix].dA - 24) < 0.001 && m_select24)
                {
                    AnchorRailAbstand = distances[ix];
                    break;
                }
                if (System.Math.Abs(distances[ix].dA - 25) < 0.001 && m_select25)
                {
                    AnchorRailAbstand = distances[ix];
                    break;
                }
            }

            if (AnchorRailAbstand.HasValue)
            {
                // The chosen spacings overwrite the inputs, so a later run without Clear resetting
                // them treats them as given spacings.
                m_sa = AnchorRailAbstand.Value.sa;
                m_sb = AnchorRailAbstand.Value.sb;
                m_dA = AnchorRailAbstand.Value.dA;
                m_ny = AnchorRailAbstand.Value.ny;
                m_a_sw_prov = AnchorRailAbstand.Value.a_sw_prov;
                // With a slab width, a_sw_prov is per metre of rail length across the rails and is
                // divided by beff in metres to give mm²/m², e.g. 2827 over beff 1000 stays 2827.
                if (m_SlabWidthOption != ESlabWidthOption.None)
                    m_a_sw_prov /= (m_beff / 1000);
            }
            else
            {
                // No enabled candidate: fields are zeroed and error 20 is set, yet the method
                // still returns true, so callers continue; CreateHDBSElements does nothing while
                // m_dA is 0.
                m_sa = 0;
                m_sb = 0;
                m_dA = 0;
                m_ny = 0;
                m_a_sw_prov = 0;
                m_ErrorCode = 20;
                Reporting.WriteLine("*** keine Anker gefunden ***");
                Reporting.WriteLine();
            }

            Reporting.WriteLine();
            Reporting.WriteLine("--- gewälter Ankerdurchmesser und Ankerabstände");
            Reporting.WriteLine($"da = {m_dA} mm; sa = {m_sa:0} mm; sb = {m_sb:0} mm");
            return true;
        }

        /// <summary>
        /// HDBSElemente erstellen
        /// </summary>
        private void CreateHDBSElements()
        {
            // Elements are created only after SetAnchorDistance chose a diameter.
            if (m_dA > 0)
            {
                double a_sa = m_sa;
                // Anchors along the anchored length, e.g. lA 2000 and sa 200 give 10.5, rounded up
                // to 11.
                int n = MathPlus.RoundUp<int>((m_lA / a_sa) + 0.5);
                // With parallel alignment, the rails run across the width, so sb becomes the step and the
                // anchor count comes from beff.
                if (m_alignment == EAnchorAlignment.Parallel)
                {
                    // With parallel alignment the rails run across the width, so sb becomes the
                    // step and the anchor count comes from beff.
                    a_sa = m_sb;
                    n = MathPlus.RoundDown<int>((beff / a_sa));
                    if (m_SlabWidthOption != ESlabWidthOption.None)
                    {
                        double edge = GetEdgeDistance(m_dA);
                        n = System.Math.Max(1, MathPlus.Round<int>((m_beff - 2 * edge) / m_sb) + 1);

                        // A rail count chosen by SetAnchorDistance takes priority over the count
                        // derived from the edge distances.
                        if (m_ny > -1)
                            n = m_ny;
                    }
                }
                // The strategy splits n anchors into element sizes between m_min_nL and m_max_nL.
                List<int> anzElemente = m_AnchorCountsStrategy.GetAnchorCounts(n, m_min_nL, m_max_nL);
                int counter = 0;
                Reporting.WriteLine();
                Reporting.WriteLine("--- Elemente");
                for (int i = 0; i < anzElemente.Count; i++)
                {
                    // The name holds diameter, ha, anchor count and element length count × step,
                    // followed by the spacing pattern: half a step, count - 1 full steps and half
                    // a step, e.g. dA 12, step 200, count 3 gives "HDB-S-12/…-3/600
                    // (100/200/200/100)", and count 6 gives "(100/5x200/100)".
                    string bezeichnung = $"HDB-S-{m_dA}/{m_ha}-{anzElemente[i]}/{anzElemente[i] * a_sa}";
                    bezeichnung += $" ({a_sa / 2:0}";
                    if (anzElemente[i] <= 4)
                        for (int j = 1; j < anzElemente[i]; j++)
                            bezeichnung += $"/{a_sa:0}";
                    else
                        bezeichnung += $"/{anzElemente[i] - 1}x{a_sa:0}";
                    bezeichnung += $"/{a_sa / 2:0})";
                    m_ElementsOnRail.Add(bezeichnung);
                    // Total anchors over all elements, passed to the stud rail position service
                    // below.
                    counter += anzElemente[i];

                    Reporting.WriteLine(bezeichnung);
                }


                // Position des Ankerbereichs
                if (StudrailPositionService is null)
                    return;

                int n_ny;
                switch (m_alignment)
                {
                    case EAnchorAlignment.Plumb:
                        // Rails across the width are beff / sb rounded and at least 1, or the rail
                        // count from SetAnchorDistance when a slab width is used.
                        n_ny = System.Math.Max(1, MathPlus.Round<int>(m_beff / m_sb));
                        if (m_SlabWidthOption != ESlabWidthOption.None)
                        {
                            n_ny = m_ny;
                        }
                        // The right slab creates the position list and the left slab adds to it,
                        // so both sides end up in the same service list.
                        if (!m_isLeftSlab)
                            StudrailPositionService.Create(m_alignment, m_t, m_sa, m_sb, m_lA, m_beff, counter, n_ny);
                        else
                            StudrailPositionService.Add(m_alignment, m_t, m_sa, m_sb, m_lA, m_beff, counter, n_ny);
                        break;
                    case EAnchorAlignment.Parallel:
                        // Parallel alignment passes the anchor total for both count arguments.
                        if (!m_isLeftSlab)
                            StudrailPositionService.Create(m_alignment, m_t, m_sa, m_sb, m_lA, m_beff, counter, counter);
                        else
                            StudrailPositionService.Add(m_alignment, m_t, m_sa, m_sb, m_lA, m_beff, counter, counter);
                        break;
                }
                // Counts only anchors on this slab's side: X < 0 for the left slab, X ≥ 0 for the
                // right.
                if (StudrailPositionService.ListOfStudrailPositions.Count > 0)
                {
                    m_StudrailPositions = StudrailPositionService.ListOfStudrailPositions[0];

                    // Summe der ausgewählten Anker
                    if (m_isLeftSlab)
                    {
                        for (int i = 0; i < m_StudrailPositions.PositionList.Count; i++)
                            if (m_StudrailPositions.PositionList[i].InsertPoint.X < 0)
                                m_SumElementsCount++;
                    }
                    else
                    {
                        for (int i = 0; i < m_StudrailPositions.PositionList.Count; i++)
                            if (m_StudrailPositions.PositionList[i].InsertPoint.X >= 0)
                                m_SumElementsCount++;
                    }
                }
            }
        }


        /// <summary>
        /// Setzt die Verfügbarkeit der Ankerdurchmesser
        /// </summary>
        public override void SetStudAvailable()
        {
            // Each diameter stays selectable only if AV allows it, it was already selected, and dm
            // exceeds its threshold; e.g. dm 200 keeps 10, 12, 14 and 16 but clears 18 (needs more
            // than 220); the flags can only be cleared here, never set.
            m_select10 = (AV[10] && m_select10 && m_dm > 170 - 10);
            m_select12 = (AV[12] && m_select12 && m_dm > 170 - 10);
            m_select14 = (AV[14] && m_select14 && m_dm > 170 - 10);
            m_select16 = (AV[16] && m_select16 && m_dm > 190 - 10);
            m_select18 = (AV[18] && m_select18 && m_dm > 230 - 10);
            m_select20 = (AV[20] && m_select20 && m_dm > 270 - 10);
            m_select25 = (AV[25] && m_select25 && m_dm > 350 - 10);
        }


        /// <summary>
        /// Berechnet die Endverankerung
        /// </summary>
        protected override void Calculation()
        {
            // Stops the calculation when the beff question was left unanswered.
            if (!PointLoadSlabWidthNotEqualBPlusDm())
                return;

            // Concrete compression field resistance, e.g. z 200, kc 0.6, fcd 16.5, alpha 45° (sin
            // × cos = 0.5) and beff 1000 give 990,000 N.
            m_VRdc_max = m_z * m_kc * m_fcd * System.Math.Sin(m_alphaRAD) * System.Math.Cos(m_alphaRAD) * m_beff;

            // kv grows with the moment ratio; kg is at least 1, e.g. Dmax 32 gives 1.0 and Dmax 16
            // gives 1.5; with md_mRd 0.5, dm 250 and kg 1, kd = 1 / (1 + 1.1 × 0.25 × 1) ≈ 0.784
            // and VRdc ≈ 0.784 × 1.0 × 250 × 1000 ≈ 196,000 N.
            m_kv = 2.2 * m_md_mRd;
            m_kg = System.Math.Max(48 / (16 + m_Dmax), 1);
            m_kd = 1 / (1.0 + m_kv * (m_dm / 1000) * m_kg);
            m_VRdc = m_kd * m_Tau_cd * m_dm * m_beff;
            DoReporting();

            // An input type not listed here runs no design step after the report.
            switch (m_shearReinforcementInputType)
            {
                case EShearReinforcementInputType.Calculation:
                    Calculation_Aswreq();
                    break;
                case EShearReinforcementInputType.InputAswReq:
                    Input_Aswreq();
                    break;
                case EShearReinforcementInputType.InputVd:
                    Input_Vd();
                    break;
            }
            Reporting.WriteLine();
        }


        /// <summary>
        /// Berechnung ohne Interaktion
        /// </summary>
        void Calculation_Aswreq()
        {
            // Lambda places the check section inside the support: t / 3 for end supports and t / 2
            // for intermediate supports.
            double Lambda = m_t / 3;
            switch (m_SupportType)
            {
                case ESupportType.EndSupport:
                    Lambda = m_t / 3;
                    break;
                case ESupportType.IntermediatesSupports:
                    Lambda = m_t / 2;
                    break;
            }

            // The first check uses the shear at Lambda + dm / 2, reduced by the distributed load
            // over beff, e.g. Ad 300,000 N, Lambda 100, dm 250, q 0.01 and beff 1000 give 300,000
            // - 225 × 10 = 297,750 N.
            m_Vd = m_Ad - (Lambda + m_dm / 2) * m_DistributedGdQd * m_beff;
            if (m_Vd <= m_VRdc)
            {
                // The -1 spacings are not reset by Clear; as values of zero or less they make the
                // next search compute both spacings.
                m_sa = -1;
                m_sb = -1;
                Reporting.WriteLine();
                Reporting.WriteLine("*** Keine Schubbewehrung erforderlich ***");
                return;
            }
            m_IsReinforcementNessessary = true;

            // The design shear is then taken further out, at Lambda + z × cot(alpha), which lowers
            // Vd under a distributed load.
            m_Vd = m_Ad - (Lambda + m_z * 1 / System.Math.Tan(m_alphaRAD)) * m_DistributedGdQd * m_beff;
            // The support force itself, not the reduced Vd, is compared with the compression field
            // limit; exceeding it sets error 10 and stops before any anchor search.
            if (m_Ad > m_VRdc_max)
            {
                Reporting.WriteLine();
                m_ErrorCode = 10;
                Reporting.WriteLine("*** maximale mögliche Tragfähigkeit überschritten ***");
                Reporting.WriteLine();
                return;
            }

            // Required area per m², e.g. Vd 300,000 N, tan 45° = 1, z 200 and beff 1000 give
            // 300,000 / (200 × 434.78 × 1000) × 1e6 ≈ 3450 mm²/m².
            m_req_As_sw_m2 = (m_Vd * System.Math.Tan(m_alphaRAD) / (m_z * m_fsd * m_beff)) * 1e6;
            Reporting.WriteLine();
            Reporting.WriteLine("--- erforderliche Anker-Bewehrung pro m²");
            Reporting.WriteLine($"req_As_sw_m2 = {m_req_As_sw_m2} mm²/m²");
            // False only for error 1000; a search that found no anchor still returns true.
            if (!SetAnchorDistance(m_req_As_sw_m2))
                return;

            // Required area of one anchor over the chosen sa × sb cell, and the diameter of a
            // round bar with that area.
            m_req_As_sw = (m_Vd * m_sa * m_sb * System.Math.Tan(m_alphaRAD) / (m_z * m_fsd * m_beff));
            m_req_dA = System.Math.Sqrt((4 * m_req_As_sw) / System.Math.PI);// Dübeldurchmessser

            // Without a slab width the resistance uses the anchor density over the full beff; with
            // one it uses ny rails, each with one anchor per sa.
            if (m_SlabWidthOption == ESlabWidthOption.None) // n_z = 1
                m_VRds = System.Math.PI / 4 * m_dA * m_dA * m_z * m_fsd / (System.Math.Tan(m_alphaRAD) * m_sa * m_sb) * m_beff;
            else
                m_VRds = m_ny * System.Math.PI / 4 * m_dA * m_dA * m_z * m_fsd / (System.Math.Tan(m_alphaRAD) * m_sa);

            //----------------------------------------
            Reporting.WriteLine();
            Reporting.WriteLine("--- Bemessungswert des Widerstands der HDB");
            Reporting.WriteLine($"VRds = {m_VRds:0.#} N");
            //----------------------------------------

            m_AsVd = (0.5 * m_Ad) / (System.Math.Tan(m_alphaRAD) * m_fsd);
            //----------------------------------------
            Reporting.WriteLine();
            Reporting.WriteLine("--- Bewehrung im Zuggurt infolge Querkraft bauseits");
            Reporting.WriteLine($"AsVd = {m_AsVd:0.#} mm²");
            //----------------------------------------

            if (System.Math.Abs(m_LineGdQd) > 0.0001)
            {
                m_lA = m_LineA;
                m_Vda = System.Math.Abs(m_Ad - m_DistributedGdQd * m_beff * (m_lA + Lambda) - m_LineGdQd * m_beff);
                m_IsShearReinforcementRequiredOutsideOfTheArea = m_Vda > m_VRdc;
            }
            else if (System.Math.Abs(m_PointGdQd) > 0.0001)
            {
                m_lA = m_PointA;
                m_Vda = System.Math.Abs(m_Ad - m_DistributedGdQd * m_beff * (m_lA + Lambda) - m_PointGdQd);
                m_IsShearReinforcementRequiredOutsideOfTheArea = m_Vda > m_VRdc;
            }
            else if (System.Math.Abs(m_DistributedGdQd) > 0.0001)
            {
                // With only a distributed load, lA is where the shear falls to VRdc, e.g. (300,000
                // - 196,000) / 10 ≈ 10,400 mm; above 35 h (8750 mm for h 250) it is capped and the
                // outside flag is set.
                m_lA = System.Math.Max(0, (m_Vd - m_VRdc) / (m_DistributedGdQd * m_beff));
                m_Vda = m_VRdc;
                if (m_lA > 35 * m_h)
                {
                    m_lA = 35 * m_h;
                    m_Vda = System.Math.Abs(m_Ad - m_DistributedGdQd * m_beff * (m_lA + Lambda));
                    m_IsShearReinforcementRequiredOutsideOfTheArea = true;
                }
            }
            else
            {
                // With no load at all, the full 35 h is used and the whole support force counts as
                // outside shear.
                m_lA = 35 * m_h;
                m_Vda = m_Ad;
                m_IsShearReinforcementRequiredOutsideOfTheArea = true;
            }

            // Uses the m_lA just set, so the lA property input is replaced in this path.
            CreateHDBSElements();
        }


        /// <summary>
        /// Berechnung bei Vorgabe von "asw,req" 
        /// </summary>
        void Input_Aswreq()
        {
            // The entered area per m² is used directly; no Vd, AsVd, req_As_sw, req_dA or lA
            // update happens in this path, and lA keeps its input value.
            if (m_req_As_sw_m2 <= 0)
            {
                Reporting.WriteLine();
                Reporting.WriteLine("*** Keine Schubbewehrung erforderlich ***");
                return;
            }

            m_IsReinforcementNessessary = true;
            Reporting.WriteLine();
            Reporting.WriteLine("--- erforderliche Anker-Bewehrung pro m²");
            Reporting.WriteLine($"req_As_sw_m2 = {m_req_As_sw_m2} mm²/m²");
            // Returns early only for error 1000, as in the other paths.
            if (!SetAnchorDistance(m_req_As_sw_m2))
                return;

            if (m_SlabWidthOption == ESlabWidthOption.None)
                m_VRds = System.Math.PI / 4 * m_dA * m_dA * m_z * m_fsd / (System.Math.Tan(m_alphaRAD) * m_sa * m_sb) * m_beff;
            else
                m_VRds = m_ny * System.Math.PI / 4 * m_dA * m_dA * m_z * m_fsd / (System.Math.Tan(m_alphaRAD) * m_sa);

            //----------------------------------------
            Reporting.WriteLine();
            Reporting.WriteLine("--- Bemessungswert des Widerstands der HDB");
            Reporting.WriteLine($"VRds = {m_VRds:0.#} N");
            //----------------------------------------


            CreateHDBSElements();
        }

        /// <summary>
        /// Berechnung mit vorgegebener Querkraft Vd
        /// </summary>
        void Input_Vd()
        {
            // The entered force is taken as the design shear without any reduction for loads near
            // the support.
            m_Vd = m_Ad;
            if (m_Vd <= m_VRdc)
            {
                Reporting.WriteLine();
                Reporting.WriteLine("*** Keine Schubbewehrung erforderlich ***");
                return;
            }

            m_IsReinforcementNessessary = true;
            // Same compression field limit as in Calculation_Aswreq; error 10 stops before the
            // anchor search.
            if (m_Ad > m_VRdc_max)
            {
                Reporting.WriteLine();
                m_ErrorCode = 10;
                Reporting.WriteLine("*** maximale mögliche Tragfähigkeit überschritten ***");
                Reporting.WriteLine();
                return;
            }

            // Same per m² formula as in Calculation_Aswreq, so the anchor search and elements
            // follow identically; only the lA and outside shear step is not run.
            m_req_As_sw_m2 = (m_Vd * System.Math.Tan(m_alphaRAD) / (m_z * m_fsd * m_beff)) * 1e6;
            Reporting.WriteLine();
            Reporting.WriteLine("--- erforderliche Anker-Bewehrung pro m²");
            Reporting.WriteLine($"req_As_sw_m2 = {m_req_As_sw_m2} mm²/m²");
            if (!SetAnchorDistance(m_req_As_sw_m2))
                return;

            m_req_As_sw = (m_Vd * m_sa * m_sb * System.Math.Tan(m_alphaRAD) / (m_z * m_fsd * m_beff));
            m_req_dA = System.Math.Sqrt((4 * m_req_As_sw) / System.Math.PI);// Dübeldurchmessser

            if (m_SlabWidthOption == ESlabWidthOption.None) // n_z = 1
                m_VRds = System.Math.PI / 4 * m_dA * m_dA * m_z * m_fsd / (System.Math.Tan(m_alphaRAD) * m_sa * m_sb) * m_beff;
            else
                m_VRds = m_ny * System.Math.PI / 4 * m_dA * m_dA * m_z * m_fsd / (System.Math.Tan(m_alphaRAD) * m_sa); // [SIA 262, 4.1.2.2.5 für Schubbewehrung auf ganze Plattenbreite]

            //----------------------------------------
            Reporting.WriteLine();
            Reporting.WriteLine("--- Bemessungswert des Widerstands der HDB");
            Reporting.WriteLine($"VRds = {m_VRds:0.#} N");
            //----------------------------------------

            m_AsVd = (0.5 * m_Ad) / (System.Math.Tan(m_alphaRAD) * m_fsd);
            //----------------------------------------
            Reporting.WriteLine();
            Reporting.WriteLine("--- Bewehrung im Zuggurt infolge Querkraft bauseits");
            Reporting.WriteLine($"AsVd = {m_AsVd:0.#} mm²");
            //----------------------------------------

            CreateHDBSElements();
        }


        /// <summary>
        /// Berechnet den Kantenabstand von Bewehrung und Plattenrand in mm in Abhängigkeit von da
        /// </summary>
        /// <param name="da"></param>
        /// <returns>Kantenabstand in mm</returns>
        double GetEdgeDistance(double da)
        {
            // A constant width option uses 50 mm and no width option uses 0; every other option
            // reads a table by concrete class and diameter.
            switch (m_SlabWidthOption)
            {
                case ESlabWidthOption.PositiveConstantValue:
                    return 50;
                case ESlabWidthOption.None:
                    return 0;
                default:
                    {
                        string pattern = @"C *(\d{2}) *\/ *(\d{2})";
                        // Uses the same second number of the class name as the Concrete setter,
                        // e.g. "C30/37" with dA 16 gives 170 mm.
                        string concreteClass = Regex.Match(Concrete, pattern).Groups[2].Value;
                        switch (concreteClass)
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
                                    case 20: return 190;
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
                                    case 20: return 170;
                                    case 25: return 210;
                                }
                                break;
                        }
                        // A class or diameter not in the tables falls back to 310 mm, the largest
                        // table value.
                        return 310;
                    }
            }
        }


        /// <summary>
        /// Ergebnis-Reporting
        /// </summary>
        private void DoReporting()
        {
            // m_VRdc_max is printed under the compression field heading labelled VRdc, and m_VRdc
            // under the shear resistance heading labelled VRd.
            Reporting.WriteLine();
            Reporting.WriteLine("--- Bemessungswert des Widerstands des Betondruckfeldes");
            Reporting.WriteLine($"VRdc = {m_VRdc_max:0.#} N");

            Reporting.WriteLine();
            Reporting.WriteLine("--- Bemessungswert des Querkraftwiderstands");
            Reporting.WriteLine($"kv = {m_kv:0.0###}");
            Reporting.WriteLine($"kg = {m_kg:0.0###}");
            Reporting.WriteLine($"kd = {m_kd:0.0###}");
            Reporting.WriteLine($"VRd = {m_VRdc:0.#} N");
        }
        #endregion Methoden
    }
}
