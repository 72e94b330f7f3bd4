/*
 * Designs anchor-type shear reinforcement for one slab side, the left or right side being chosen
 * at construction, from concrete grade, geometry and loads set through properties and inherited
 * fields. Calculation first derives the concrete shear resistance VRdc and then branches on
 * ShearReinforcementInputType: it derives the required area from the support force, searches by
 * bisection for the force that matches an entered area, or checks an entered force directly.
 * Whenever reinforcement is needed, the active path fixes cot θ and checks it against the
 * compression field resistance. It then derives the required area per m², lets SetAnchorDistance
 * choose the diameter and spacings, and has CreateHDBSElements turn them into element strings and
 * studrail positions. Results stay in fields that the properties and the explicit interface
 * members read. Input_Vd calls Clear at its start, so each of its passes begins from reset
 * results.
 */
namespace SOLRITO.Calculation.Kernel.SOLMENIA
{
    using ASFrame.Extensions;
    using SOLRITO.Calculation.Kernel;
    using SOLRITO.Calculation.Kernel.SOLMENIA.Strategies;
    using SOLRITO.Contracts;
    using SOLRITO.Contracts.HDBS;
    using SellaVia.Math;
    using System;
    using System.ComponentModel;
    using System.Collections.Generic;
    using System.Linq;
    using System.Text.RegularExpressions;
    /// <summary>
    /// Inputs and results sit in fields; most properties and interface members only read or write
    /// them, so each result reflects the last pass through Calculation, Input_Vd or Clear.
    /// </summary>
    internal class HDBSCalculationEC2Core : HDBSCalculationCoreBase, IEC2ResultHDBSValues, ICalculationResult, ICalculationErrorResult, IResultHDBSValues
    {
        /// <summary>
        /// Written by the Concrete setter as alphaCC · fck / 1.5, so C30/37 gives 0.85 · 30 / 1.5 =
        /// 17.0; it feeds VRdc_max and the point-load limit.
        /// </summary>
        protected double m_fcd;

        /// <summary>
        /// Taken from a table keyed on the second number of the concrete grade; a grade missing
        /// from the table leaves the earlier value in place.
        /// </summary>
        protected double m_Tau_cd;

        private double m_alpha;

        private double m_alphaRAD;

        /// <summary>
        /// Limit for a point load nearer than 2 · dm; Clear sets -1 and only Calculation_Aswreq
        /// computes it.
        /// </summary>
        private double m_VRd_max_Pointloadlt2d;

        /// <summary>
        /// Compression field resistance, recomputed whenever cot θ changes; SetSaSbMax also reads
        /// it, so it has to be current before SetAnchorDistance runs.
        /// </summary>
        private double m_VRdc_max;

        private double m_VRds;

        /// <summary>
        /// Concrete resistance without reinforcement, never below m_VRdc_min; a design force Vdc
        /// above it switches reinforcement on.
        /// </summary>
        private double m_VRdc;

        /// <summary>
        /// Support force; Input_Aswreq overwrites it while searching for the force that matches an
        /// entered area and leaves the last value it tried.
        /// </summary>
        private double m_Ad;

        /// <summary>
        /// Force for the check without reinforcement; Calculation_Aswreq reduces Ad by load over
        /// anchor depth plus dm, while Input_Vd takes Ad unchanged.
        /// </summary>
        private double m_Vdc;

        /// <summary>
        /// Force for the checks with reinforcement; it is reduced only over the anchor depth, so
        /// for non-negative distributed load it is never below Vdc.
        /// </summary>
        private double m_Vdmax;

        private double m_Vda;

        private double m_Dmax;

        private double m_md_mRd;

        protected double m_dm;

        private double m_z;

        protected double m_beff;

        /// <summary>
        /// A zero or negative spacing lets SetAnchorDistance choose it; a run overwrites it with
        /// the chosen value, with 0 when no candidate fits, or with -1 when no reinforcement is
        /// needed, so set it again before recalculating.
        /// </summary>
        private double m_sa;

        /// <summary>
        /// Same rules as m_sa, applied across the width.
        /// </summary>
        private double m_sb;

        private double m_t;

        private double m_a_sw_prov;

        /// <summary>
        /// Entered value in InputAswReq mode, computed value otherwise; Clear never resets it,
        /// which lets Input_Aswreq keep the entered value across its passes.
        /// </summary>
        private double m_req_As_sw_m2;

        protected double m_min_As_sw_m2;

        /// <summary>
        /// Area per single anchor for the chosen spacings; Clear keeps it in InputAswReq mode.
        /// </summary>
        private double m_req_As_sw;

        private double m_req_dA;

        private double m_dA;

        private double m_AsVd;

        /// <summary>
        /// Anchors across beff in one row, as counted by SetAnchorDistance; -1 when the chosen
        /// branch did not count them.
        /// </summary>
        private int m_ny;

        private bool m_SbLikeSa;

        /// <summary>
        /// Supplies the per-element anchor counts that CreateHDBSElements requests.
        /// </summary>
        private IAnchorCountsStrategy m_AnchorCountsStrategy;

        /// <summary>
        /// Candidates gathered by SetAnchorDistance; only Clear empties the list, so without a
        /// Clear between runs older candidates take part in the next sort and selection.
        /// </summary>
        private List<AnchorDistance> distances = new List<AnchorDistance>();

        /// <summary>
        /// Built lazily by the SumElements getter; an empty string means it has not been built
        /// since the last Clear.
        /// </summary>
        private string m_SumElements;

        /// <summary>
        /// Studrail positions on this slab's side; CreateHDBSElements adds to it and Clear resets
        /// it to 0.
        /// </summary>
        private int m_SumElementsCount;

        private ESupportType m_SupportType;

        private ELoadOption m_LoadOption;

        /// <summary>
        /// Tolerance for the anchor-count and spacing comparisons in SetAnchorDistance.
        /// </summary>
        private double eps = 0.001;

        private EShearReinforcementInputType m_shearReinforcementInputType;

        /// <summary>
        /// Set when the force at the end of the anchored length still exceeds VRdc, or when that
        /// length had to be capped at 35 · m_h.
        /// </summary>
        private bool m_IsShearReinforcementRequiredOutsideOfTheArea;

        private const double m_defaultRatioSySx = 3.0;

        private double m_rhoL;

        protected double m_fck;

        /// <summary>
        /// Design stress used in every required-area, VRds and AsVd formula; Calculation_Aswmin
        /// divides it again by 1.15.
        /// </summary>
        protected double m_fsd = 434.7826086956522;

        /// <summary>
        /// Lower bound for VRdc, written by SetVminValue from dm, beff, fck and k.
        /// </summary>
        protected double m_VRdc_min;

        /// <summary>
        /// True only when cotTheta was set to a positive value; when false, the paths derive cot θ
        /// themselves and may solve it again after a failed compression check.
        /// </summary>
        private bool m_IscotThetaInput;

        /// <summary>
        /// Zero or negative means cot θ is derived from VRd,cc; after a pass it holds a positive
        /// clamped value, so the next pass takes it as given unless it is reset, as Input_Aswreq
        /// does with -1.
        /// </summary>
        protected double m_cotTheta;

        /// <summary>
        /// Strut angle used for the anchors; it equals cot θ for dm &gt; 400, otherwise
        /// SetcotThetaHDBSValue derives it and clamps it to 1.2 to 4.0; Clear sets -1.
        /// </summary>
        protected double m_cotThetaHDBS;

        protected double m_Theta_RAD;

        protected double m_ThetaHDBS_RAD;

        /// <summary>
        /// Smallest anchor count per element handed to the strategy; while it is 2, the parallel
        /// layout raises an odd count across the width to the next even count.
        /// </summary>
        private int m_min_nL = 2;

        /// <summary>
        /// Anchored length; CreateHDBSElements lays anchors out to the larger of this and 0.5 · dm.
        /// </summary>
        private double m_lA = 2000;

        private EMaterialTransversReinforcement m_TransversReinforcementOption;

        /// <summary>
        /// Stays 0 after Clear unless cot θ had to be derived from it.
        /// </summary>
        private double m_VRdcc;

        /// <summary>
        /// Set to 0.75 · m_nue2 by SetNueValues; it scales VRdc_max.
        /// </summary>
        protected double m_nue1;

        private double m_nue2;

        /// <summary>
        /// These coefficients are protected and writable, so a derived class can change them; the
        /// CRdc interface member does not read preFactorCRdc.
        /// </summary>
        protected double preFactorCRdc = 0.15;

        protected double alphaCC = 0.85;

        /// <summary>
        /// Clamp range for cot θ; every derived or solved value is forced into it.
        /// </summary>
        protected double cotThetaMin = 1.2;

        protected double cotThetaMax = 3.0;

        /// <summary>
        /// Erstellt eine neue Instanz der HDBSCalculationEC2Core-Klasse.
        /// </summary>
        /// <param name="serviceContainer">Service-Container</param>
        /// <param name="serviceProvider">Stellt benutzerdefinierten Supportinformationen bereit.</param>
        /// <param name="isLeftSlab">legt fest, ob linke (True) oder rechte (False) Platte berechnet wird</param>
        public HDBSCalculationEC2Core(IApplicationService serviceContainer, IServiceProvider serviceProvider, bool isLeftSlab)
            : base(serviceContainer, serviceProvider, isLeftSlab)
        {
            // Only this strategy is assigned here; CreateHDBSElements asks it to split the row
            // count into element counts between m_min_nL and m_max_nL.
            m_AnchorCountsStrategy = new UniformlyAnchorCountsStrategy();
        }

        /// <summary>
        /// Ruft den Wert Reinforcementshare der Ausnutzung des Verbindungsmittels für die Schubbewehrung.
        /// </summary>
        [Description("Querbewehrungsanteil >= 20% oder >= 50% ")]
        public EMaterialTransversReinforcement TransversReinforcementOption
        {
            get { return m_TransversReinforcementOption; }
            // Only GreaterOrEqual50Percent together with m_h <= 400 raises sb_max to 1.5 · m_h in
            // SetSaSbMax.
            set { m_TransversReinforcementOption = value; }
        }

        /// <summary>
        /// Ruft den Wert für Neigung Druckstrebenwinkel ab oder legt diesen fest.
        /// </summary>
        [Description("Neigung Druckstrebenwinkel")]
        public double cotTheta
        {
            get { return m_cotTheta; }
            set
            {
                m_cotTheta = value;
                // Any value <= 0 marks cot θ as not entered, so the paths may derive it and solve
                // for it again when the compression check fails.
                m_IscotThetaInput = m_cotTheta > 0.0;
            }
        }

        /// <summary>
        /// Ruft den Wert für den Längsbewehrungsgrad  ab oder legt diesen fest.
        /// </summary>
        [Description("Längsbewehrungsgrad [%]")]
        public double RhoL
        {
            get { return m_rhoL; }
            // Multiplied with fck under a cube root for VRdc, so 0 gives VRdc = 0 and m_VRdc_min
            // then governs.
            set { m_rhoL = value; }
        }

        /// <summary>
        /// Ruft den Wert der SchubbewehrungDefinition berechnen oder eingeben ab  oder legt diesen fest.
        /// </summary>
        [Description("Schubbewehtung a,sw,req berechnen oder eingeben")]
        public EShearReinforcementInputType ShearReinforcementInputType
        {
            get { return m_shearReinforcementInputType; }
            // Selects the branch in Calculation; InputAswReq also makes Clear keep req_As_sw.
            set { m_shearReinforcementInputType = value; }
        }

        /// <summary>
        /// Ruft den Wert für die Lastoption ab oder legt diesen fest, ob Linien- oder Punktlast.
        /// </summary>
        [Description("Lastoption Linien- oder Punktlast")]
        public ELoadOption LoadOption
        {
            get { return m_LoadOption; }
            // Only PointLoad, with a non-zero point load, triggers the beff question in
            // PointLoadSlabWidthNotEqualBPlusDm.
            set { m_LoadOption = value; }
        }

        /// <summary>
        /// Ruft den Wert Lastaufnahme ab oder legt diesen fest, ob am Plattenrand oder innen liegend.
        /// </summary>
        [Description("rechn. Auflager und Auflagertyp")]
        public ESupportType SupportType
        {
            get { return m_SupportType; }
            // IntermediatesSupports gives an anchor depth of t/2 and starts the elements at sa;
            // EndSupport gives t/3, which is also the default.
            set { m_SupportType = value; }
        }

        /// <summary>
        /// Ruft die berechnete Länge des ankerbewehrten Bereichs ab oder legt diese fest.
        /// </summary>
        [Description("Länge des ankerbewehrten Bereichs")]
        public double lA
        {
            get { return m_lA; }
            // Calculation_Aswreq overwrites this before CreateHDBSElements reads it, so an entered
            // value matters only for the input paths.
            set { m_lA = value; }
        }

        /// <summary>
        /// Ruft den Wert Concrete ab oder legt diesen fest.
        /// </summary>
        public override string Concrete
        {
            get => base.Concrete;
            set
            {
                base.Concrete = value;
                // Takes both strength numbers from a grade such as C30/37 or C 30 / 37, giving
                // group 1 = 30 and group 2 = 37; only two-digit numbers match.
                string pattern = "C *(\\d{2}) *\\/ *(\\d{2})";
                Match match = Regex.Match(Concrete, pattern);

                // The second number picks τcd: for C30/37 the case "37" gives 1.1.
                switch (match.Groups[2].Value)
                {
                    case "25":
                        this.m_Tau_cd = 0.9;
                        break;
                    case "30":
                        this.m_Tau_cd = 1.0;
                        break;
                    case "37":
                        this.m_Tau_cd = 1.1;
                        break;
                    case "45":
                        this.m_Tau_cd = 1.2;
                        break;
                    case "50":
                        this.m_Tau_cd = 1.25;
                        break;
                    case "55":
                        this.m_Tau_cd = 1.35;
                        break;
                    case "60":
                        this.m_Tau_cd = 1.4;
                        break;
                }

                // The first number becomes fck; SetSaSbMax, GetNueValue and GetEdgeDistance parse
                // the same grade again.
                this.m_fck = Convert.ToDouble(match.Groups[1].Value);

                this.m_fcd = alphaCC * m_fck / 1.5;
            }
        }

        /// <summary>
        /// Ruft den Verhältnis des Biegemoments und des Biegewiderstands ab oder legt diesen fest.
        /// </summary>
        [Description("Verhältnis des Biegemoments und des Biegewiderstands")]
        public double md_mRd
        {
            get { return m_md_mRd; }
            set { m_md_mRd = value; }
        }

        /// <summary>
        /// Ruft den Wert des Bemessungswerts des max. Widerstands des Betondruckfeldes ab.
        /// </summary>
        [Description("Bemessungswert des max. Widerstands des Betondruckfeldes [N]")]
        public double VRdc_max
        {
            get { return m_VRdc_max; }
        }

        /// <summary>
        /// Ruft den Wert der Bemessungswert der Querkraft ab.
        /// </summary>
        [Description("Bemessungswert der Querkraft [N]")]
        public double VEdc
        {
            get { return m_Vdc; }
        }

        /// <summary>
        /// Ruft den Vdmax - Wert der Bemessungswert der Querkraft am Auflageranschnitt ab.
        /// </summary>
        [Description("Bemessungswert der Querkraft am Auflageranschnitt [N]")]
        public double VEdmax
        {
            get { return m_Vdmax; }
        }

        /// <summary>
        /// Ruft die Querkraft außerhalb der HDB-S-Elemente ab.
        /// </summary>
        [Description("Querkraft außerhalb der HDB-S-Elemente [N]")]
        public double Vda
        {
            get { return m_Vda; }
        }

        /// <summary>
        /// Ruft den Wert der Bemessungswert des Querkraftwiderstands ab.
        /// </summary>
        [Description("Bemessungswert des Querkraftwiderstands [N]")]
        public double VRdc
        {
            get { return m_VRdc; }
        }

        /// <summary>
        /// Ruft  der Wert der VRds - Bemessungswert des Widerstands der HDB ab.
        /// </summary>
        [Description("Bemessungswert des Widerstands der HDB [N]")]
        public double VRds
        {
            get { return m_VRds; }
        }

        /// <summary>
        /// Ruft den Wert der erforderlichen Querschnittsfläche der Anker ab oder legt diese fest.
        /// </summary>
        [Description("erforderliche Querschnittsfläche der Anker [mm²]")]
        public double req_As_sw
        {
            get { return m_req_As_sw; }
            set { m_req_As_sw = value; }
        }

        /// <summary>
        /// Ruft den Wert der erforderlichen Querschnittsfläche der Anker ab oder legt diese fest.
        /// </summary>
        [Description("erforderliche Querschnittsfläche der Anker [mm²/m²]")]
        public double req_As_sw_m2
        {
            get { return m_req_As_sw_m2; }
            // In InputAswReq mode this entered value drives Input_Aswreq; the other paths replace
            // it with the computed area.
            set { m_req_As_sw_m2 = value; }
        }

        /// <summary>
        /// Ruft den Wert AsVd - Bewehrung im Zuggurt infolge Querkraft bauseits ab.
        /// </summary>
        [Description("Bewehrung im Zuggurt infolge Querkraft bauseits [mm²]")]
        public double AsVd
        {
            get { return m_AsVd; }
        }

        /// <summary>
        /// Ruft den Wert des der erforderlichen Ankerdurchmessers ab.
        /// </summary>
        [Description("erforderlicher Ankerdurchmesser [mm]")]
        public double req_dA
        {
            get { return m_req_dA; }
        }

        /// <summary>
        /// Ruft den Wert des Ankerdurchmessers ab.
        /// </summary>
        [Description("Ankerdurchmesser [mm]")]
        public double dA
        {
            get { return m_dA; }
        }

        /// <summary>
        /// Ruft den Wert der vorhandenen Bewehrung ab.
        /// </summary>
        [Description("vorhandene Bewehrung (mm²/m²) bzw. (mm²)")]
        public double a_sw_prov
        {
            // Given per m²; when the slab-width option is not Exactly, SetAnchorDistance converts
            // it from per metre of beff to per m² at selection.
            get { return m_a_sw_prov; }
        }

        /// <summary>
        /// Liest oder legt die Größtkornfestigkeit in [mm] fest.
        /// </summary>
        [Description("Grösstkorn der Gesteinskörnung  [mm]")]
        public double Dmax
        {
            get { return m_Dmax; }
            set { m_Dmax = value; }
        }

        /// <summary>
        /// Ruft den Wert Ankerabstand in Längsrichtung ab oder legt diesen fest.
        /// </summary>
        [Description("Ankerabstand in Längsrichtung [mm]")]
        public double sa
        {
            get { return m_sa; }
            set { m_sa = value; }
        }

        /// <summary>
        /// Ruft den Ankerabstand in Querrichtung ab oder legt diesen fest.
        /// </summary>
        [Description("Ankerabstand in Querrichtung [mm]")]
        public double sb
        {
            get { return m_sb; }
            set { m_sb = value; }
        }

        /// <summary>
        /// Ruft den Ad-Wert die Auflagerkraft ab oder legt diesen fest.
        /// </summary>
        [Description("Auflagerkraft [N]")]
        public double Ad
        {
            get { return m_Ad; }
            set { m_Ad = value; }
        }

        /// <summary>
        /// Ruft den Beff - Wert der mitwirkenden Plattenbreite ab oder legt diesen fest.
        /// </summary>
        [Description("mitwirkende Plattenbreite [mm]")]
        public double beff
        {
            get { return m_beff; }
            set { m_beff = value; }
        }

        /// <summary>
        /// Ruft den Wert für den Druckfeldwinkel in Grad ab oder legt diesen fest.
        /// </summary>
        [Description("Druckfeldneigung [°]")]
        public double Alpha
        {
            get { return m_alpha; }
            set
            {
                m_alpha = value;
                // Keeps the radian copy in step, so 45° becomes 0.7854.
                m_alphaRAD = m_alpha * Math.PI / 180.0;
            }
        }

        /// <summary>
        /// Ruft den Wert der mittleren statischen Nutzhöhe ab oder legt diese fest.
        /// </summary>
        [Description("mittlere statische Nutzhöhe [mm]")]
        public double dm
        {
            get { return m_dm; }
            // Has to be positive because k divides 200 by it; it also decides which diameters
            // SetStudAvailable keeps.
            set { m_dm = value; }
        }

        /// <summary>
        /// Ruft den Hebelarm der inneren Kräfte z ab oder legt diesen fest.
        /// </summary>
        [Description("Hebelarm der inneren Kräfte [mm]")]
        public double z
        {
            get { return m_z; }
            // Lever arm used in VRdc_max, VRd,cc and every area and VRds formula.
            set { m_z = value; }
        }

        /// <summary>
        /// Ruft die Auflagertiefe t ab oder legt diese fest.
        /// </summary>
        [Description("Auflagerbreite [mm]")]
        public double t
        {
            get { return m_t; }
            // The anchor depth is a third or a half of this, depending on SupportType.
            set { m_t = value; }
        }

        /// <summary>
        /// Liest oder legt fest, ob der Abstand Sb und Sa identisch sind.
        /// </summary>
        [Description("sb = sa")]
        public bool SbLikeSa
        {
            get { return m_SbLikeSa; }
            // When set, SetAnchorDistance forces sb equal to sa, as a square grid.
            set { m_SbLikeSa = value; }
        }

        /// <summary>
        /// Alle Daten werden gelöscht.
        /// </summary>
        public override void Clear()
        {
            base.Clear();

            // Empties the candidate list so the next SetAnchorDistance starts fresh.
            this.distances.Clear();

            m_VRdc_max = 0.0;
            m_VRds = 0.0;
            m_VRdc = 0.0;
            m_Vda = 0.0;

            // -1 marks the point-load limit as not computed.
            m_VRd_max_Pointloadlt2d = -1;
            m_VRdcc = 0;
            m_nue1 = 0.0;
            m_nue2 = 0.0;

            m_a_sw_prov = 0.0;

            // An entered per-anchor area survives the Clear that Input_Vd runs in InputAswReq
            // mode.
            if (m_shearReinforcementInputType != EShearReinforcementInputType.InputAswReq)
            {
                m_req_As_sw = 0.0;
            }

            m_req_dA = 0.0;
            m_dA = 0.0;
            m_AsVd = 0.0;
            m_min_As_sw_m2 = 0.0;

            // An empty summary makes the SumElements getter rebuild it from m_ElementsOnRail on
            // its next read.
            m_SumElements = string.Empty;
            m_SumElementsCount = 0;

            m_IsShearReinforcementRequiredOutsideOfTheArea = false;

            // -1 marks the anchor strut angle as not derived yet; m_cotTheta itself is left
            // untouched.
            m_cotThetaHDBS = -1;
        }

        /// <summary>
        /// Prüfen, ob die Breite der Platte (b) dem des Punktlastbereich (a) plus der Höhe der Platte (d) entspricht
        /// </summary>
        private bool PointLoadSlabWidthNotEqualBPlusDm()
        {
            // Returns false only when the user declines to go on; every other case lets
            // Calculation proceed, and only the Calculation mode is checked.
            if (m_shearReinforcementInputType != EShearReinforcementInputType.Calculation)
            {
                return true;
            }

            // No question is asked without a point load or while data is being written back.
            if (m_LoadOption != ELoadOption.PointLoad || Math.Abs(m_PointGdQd) < 0.001 || this.m_isDataWritingBack)
            {
                return true;
            }

            // Example: beff 1200, PointB 900 and dm 250 give 1150, which differs from 1200, so the
            // user is asked.
            if (Math.Abs(m_beff - (m_PointB + m_dm)) > 0.001)
            {
                ParameterRequest<YesNoRequest> request = new ParameterRequest<YesNoRequest>("PointLoadSlabWidthNotEqualBPlusDm", YesNoRequest.No);
                request.Params.Add("beff", m_beff);
                request.Params.Add("beff+dm", m_PointB + m_dm);
                OnRequesting(request);
                // Yes clears m_isRepeated and proceeds; No sets it and stops Calculation; any
                // other answer falls through to true.
                switch (request.Answer)
                {
                    case YesNoRequest.Yes:
                        m_isRepeated = false;
                        break;
                    case YesNoRequest.No:
                        m_isRepeated = true;
                        return false;
                }
            }

            return true;
        }

        protected virtual void SetSaSbMax(ref double sa_max, ref double sb_max)
        {
            string pattern = "C *(\\d{2}) *\\/ *(\\d{2})";
            Match match = Regex.Match(Concrete, pattern);

            if (m_TransversReinforcementOption == EMaterialTransversReinforcement.GreaterOrEqual50Percent && m_h <= 400)
            {
                // Spacing across the width, which is capped further for parallel alignment in
                // SetAnchorDistance.
                sb_max = 1.5 * m_h;//Maximaler Abstand der HDBs in Querrichtung => EC2 9.2.1.4 (4) also h * 1,5 
            }
            else
            {
                sb_max = 1.0 * m_h;
            }

            // The spacing along the span shrinks as Vdmax uses more of VRdc_max: for m_h = 300 and
            // Vdmax = 0.5 · VRdc_max the limit is 0.6 · 300 = 180.
            if (m_h <= 400)
            {
                if (m_Vdmax <= 0.3 * this.m_VRdc_max) // <= 30% von max. Querkraft
                {
                    sa_max = 0.8 * m_h;
                }
                else if (m_Vdmax <= 0.6 * this.m_VRdc_max)// <= 60% von max. Querkraft)
                {
                    sa_max = 0.6 * m_h;
                }
                else // übrige => 0.25 h
                {
                    sa_max = 0.25 * m_h;
                }
            }
            else //h > 400
            {
                if (m_Vdmax <= 0.3 * this.m_VRdc_max)// <= 30% von max. Querkraft
                {
                    sa_max = 0.7 * m_h;
                }
                else if (m_Vdmax <= 0.6 * this.m_VRdc_max)// <= 60% von max. Querkraft)
                {
                    sa_max = 0.5 * m_h;
                }
                else
                {
                    sa_max = 0.25 * m_h;
                }
            }
        }

        protected virtual void SetNueValues()
        {
            // fck 30 gives min(1, 1.1 − 0.06) = 1.0 and nue1 = 0.75; fck 60 gives 0.98 and 0.735.
            m_nue2 = Math.Min(1.0, 1.1 - (m_fck / 500.0));
            m_nue1 = 0.75 * m_nue2;
        }

        protected virtual void SetVminValue(double k)
        {
            // vMin is 0.0525 up to dm 600 and falls linearly to 0.0375 at dm 800. For dm 250, fck
            // 30 and beff 1000, k is 1.894 and VRdc_min is about 125,000.
            double vMin = 0.0525 + (-7.5E-05 * Math.Max(0.0, Math.Min(200.0, this.m_dm - 600.0)));
            this.m_VRdc_min = vMin / 1.5 * Math.Pow(k, 1.5) * Math.Sqrt(m_fck) * this.m_dm * this.m_beff;
        }

        protected virtual void SetcotThetaHDBSValue()
        {
            // Above dm 400 the anchors use the same strut angle without the extra clamp.
            if (m_dm > 400)
            {
                m_cotThetaHDBS = m_cotTheta;
                m_ThetaHDBS_RAD = m_Theta_RAD;
                return;
            }

            // Example: dm 200 gives factor 1, so θHDBS = 0.9 · θ − 1.15°, and cot θ 1.2 (θ 39.81°)
            // becomes 34.68°, cot about 1.45; at dm 400 the factor is 1.0 and the offset 0, so
            // only the clamp differs from the branch above.
            double hilfsWert = Math.Max(1.0, m_dm / 200.0);

            m_ThetaHDBS_RAD = ((0.8 + 0.1 * hilfsWert) * (m_Theta_RAD * 180.0 / Math.PI) - (2.3 - 1.15 * hilfsWert)) * (Math.PI / 180.0);

            m_cotThetaHDBS = 1.0 / Math.Tan(m_ThetaHDBS_RAD);
            m_cotThetaHDBS = Math.Max(1.2, Math.Min(m_cotThetaHDBS, 4.0));
        }

        protected virtual double GetNueValue()
        {
            string pattern = "C *(\\d{2}) *\\/ *(\\d{2})";
            Match match = Regex.Match(Concrete, pattern);

            // The integer fck from the grade decides the case, while the reduced formula uses the
            // field m_fck: C60/75 gives 0.675 · (1 − 60/500) = 0.594.
            int fck = Convert.ToInt32(match.Groups[1].Value);

            if (fck < 55)
            {
                return 0.675;
            }

            return 0.675 * (1 - (m_fck / 500.0));
        }

        /// <summary>
        /// Tries the anchor diameters in turn, derives spacings sa and sb and the count across for
        /// each, keeps the ones that meet the minimum spacing of 6 · da and the maxima, sorts them
        /// by anchor density and picks the first enabled diameter. It returns false only when the
        /// preceding stud lookup reports an error.
        /// </summary>
        private bool SetAnchorDistance(double req_As_sw_m2)
        {
            // m_h 250 gives 4 · √25 = 20, so 25 mm anchors drop out.
            double maxdA = 4.0 * Math.Sqrt(m_h / 10.0);
            double sa_max = 0;
            double sb_max = 0;
            // SetSaSbMax reads m_Vdmax and m_VRdc_max, so the callers compute both before calling
            // this.
            SetSaSbMax(ref sa_max, ref sb_max);

            Reporting.WriteLine();
            Reporting.WriteLine("--- max Ankerdurchmesser und max. Ankerabstand");
            Reporting.WriteLine(string.Format("maxdA = {0:0.###} mm", maxdA));
            Reporting.WriteLine(string.Format("sa_max = {0:0.#} mm", sa_max));
            Reporting.WriteLine(string.Format("sb_max = {0:0.#} mm", sb_max));

            Get_Stud_ha_ld();

            // Error code 1000 with false stops the caller before any spacing is derived.
            if (AV.ErrorNr > 0)
            {
                m_ErrorCode = 1000;
                return false;
            }

            if (m_alignment == EAnchorAlignment.Parallel)
            {
                // beff 1000 caps sb_max at 480.
                sb_max = Math.Min((m_beff - 40) / 2, sb_max);
            }

            // Candidates are 10, 12, 14, 16, 18 and 20, then 22 is swapped for 25, after which the
            // step to 27 ends the loop: seven diameters in all.
            for (int da = 10; da <= 22; da += 2)
            {
                if (da == 22)
                {
                    da = 25;
                }

                if (da > maxdA + 0.0001)
                {
                    break;
                }

                double areaOfReinforcement = (Math.PI * 0.25 * Math.Pow(da, 2.0));
                // Example: 1000 mm²/m² with 12 mm anchors of 113.1 mm² needs 8.84 anchors per m².
                double req_anchor_count_per_qm = req_As_sw_m2 / areaOfReinforcement;

                AnchorDistance d = new AnchorDistance() { dA = da, ny = -1 };
                // Candidates closer than this in either direction are dropped at the end.
                double NormativeSpacingShearReinf = 6.0 * da;

                if (m_sa <= 0)
                {
                    if (m_SbLikeSa)
                    {
                        // Square grid across beff: √8.84 = 2.97 anchors per metre, so 3 anchors
                        // span 1000 mm. With C30/37 and 12 mm the edge distance is 130, giving sb
                        // = 740 / 2 = 370 before rounding.
                        if (m_SlabWidthOption != ESlabWidthOption.Exactly)
                        {
                            double edgeDistance = GetEdgeDistance(da);

                            int number = MathPlus.RoundUp<int>(m_beff / (1000.0 / Math.Sqrt(req_anchor_count_per_qm)));
                            d.sb = MathPlus.RoundDown((m_beff - 2.0 * edgeDistance) / (number - 1), -1);
                            d.sa = d.sb;

                            double anchorCount = 1000.0 / d.sa;

                            // More anchors are added across while sb is too wide or too few
                            // anchors are provided: at sb 370 there are 1000/370 · 3 = 8.1 < 8.84,
                            // so 4 anchors give about 247 and 16.2 anchors, which is enough.
                            while (d.sb > sb_max || (anchorCount * number < m_beff / 1000.0 * req_anchor_count_per_qm - eps && d.sb > NormativeSpacingShearReinf))
                            {
                                number++;
                                d.sb = MathPlus.RoundDown((m_beff - 2.0 * edgeDistance) / (number - 1), -1);
                                d.sa = d.sb;
                                anchorCount = 1000.0 / d.sa;
                            }

                            d.sa = d.sb;
                            d.ny = number;
                            anchorCount = 1000.0 / d.sa;

                            // The loop can also stop because sb reached 6 · da; a candidate that
                            // is still short is skipped.
                            if (anchorCount * number < m_beff / 1000.0 * req_anchor_count_per_qm - eps)
                            {
                                continue;
                            }
                        }
                        else
                        {
                            // With the Exactly width option, the square spacing 1000/√n is capped
                            // by both maxima.
                            d.sa = MathPlus.RoundDown(Math.Min(Math.Min(1000.0 / Math.Sqrt(req_anchor_count_per_qm), sa_max), sb_max), -1);
                            d.sb = d.sa;
                        }
                    }
                    else if (m_sb <= 0)
                    {
                        d.sb = MathPlus.RoundDown(sb_max, -1);
                        if (m_SlabWidthOption == ESlabWidthOption.Exactly)
                        {
                            // Dividing the demand by 3 makes sb about three times sa before
                            // rounding: 8.84 per m² gives sb 582.5, then capped by sb_max.
                            d.sb = MathPlus.RoundDown(Math.Min(sb_max, 1000.0 / Math.Sqrt(req_anchor_count_per_qm / 3.0)), -1);
                            double sem = 1000.0 / d.sb;
                            double anchorCount = req_anchor_count_per_qm / sem;

                            d.sa = MathPlus.RoundDown(1000.0 / anchorCount, -1);
                            // If sa would pass its limit, it is fixed at sa_max and sb is derived
                            // from the demand, unless even sa_max is below 6 · da, which skips the
                            // diameter.
                            if (d.sa > sa_max)
                            {
                                if (sa_max < NormativeSpacingShearReinf)
                                {
                                    continue;
                                }
                                d.sa = MathPlus.RoundDown(sa_max, -1);
                                anchorCount = 1000.0 / d.sa;
                                sem = req_anchor_count_per_qm / anchorCount;
                                d.sb = MathPlus.RoundDown(Math.Min(sb_max, 1000.0 / sem), -1);
                            }
                            // Too narrow a sa is raised to 6 · da and sb narrowed to keep the
                            // demand.
                            if (d.sa < NormativeSpacingShearReinf)
                            {
                                d.sa = MathPlus.RoundUp(NormativeSpacingShearReinf, -1);
                                anchorCount = 1000.0 / d.sa;
                                sem = req_anchor_count_per_qm / anchorCount;
                                d.sb = MathPlus.RoundDown(Math.Min(sb_max, 1000.0 / sem), -1);
                            }
                        }
                        else
                        {
                            double edgeDistance = GetEdgeDistance(da);
                            // Starts from the same threefold sb, then fits a whole anchor count
                            // across beff between the edge distances and adds anchors until sb
                            // fits sb_max.
                            d.sb = MathPlus.RoundDown(1000.0 / Math.Sqrt(req_anchor_count_per_qm / 3.0), -1);
                            bool isFixed = false;
                            int number;
                            do
                            {
                                number = MathPlus.RoundUp<int>(m_beff / d.sb);
                                d.sb = MathPlus.RoundDown((m_beff - 2.0 * edgeDistance) / (number - 1), -1);
                                while (d.sb > sb_max)
                                {
                                    number++;
                                    d.sb = MathPlus.RoundDown((m_beff - 2.0 * edgeDistance) / (number - 1), -1);
                                }
                                if (m_alignment == EAnchorAlignment.Parallel && this.m_min_nL == 2 && number % 2 == 1)
                                {
                                    number++;
                                }
                                // Parallel rows must fit in beff − 40; otherwise sb is shrunk to
                                // share that width.
                                if (m_alignment == EAnchorAlignment.Parallel && number * d.sb > m_beff - 40.0)
                                {
                                    d.sb = MathPlus.RoundDown((m_beff - 40) / number, -1);
                                }

                                // Anchors needed per metre of span in each of the rows across.
                                double anchorCount = req_anchor_count_per_qm * (m_beff / 1000.0) / number;
                                if (isFixed == false)
                                {
                                    d.sa = MathPlus.RoundDown(1000.0 / anchorCount, -1);
                                    if (d.sa > sa_max)
                                    {
                                        // Here continue acts on the do-while, whose condition is
                                        // false on this pass, so the loop ends with sa above
                                        // sa_max and the range check below drops the candidate.
                                        if (sa_max < NormativeSpacingShearReinf)
                                        {
                                            continue;
                                        }
                                        d.sa = MathPlus.RoundDown(sa_max, -1);
                                        anchorCount = 1000.0 / d.sa;
                                        double sem = req_anchor_count_per_qm / anchorCount;
                                        d.sb = MathPlus.RoundDown(Math.Min(sb_max, 1000.0 / sem), -1);
                                        // A second pass recomputes the count across from the new
                                        // sb while keeping sa, then clears the flag and ends.
                                        isFixed = true;
                                    }
                                    else if (d.sa < NormativeSpacingShearReinf)
                                    {
                                        // Adding anchors across lowers the share of each row, so
                                        // sa widens until it reaches 6 · da.
                                        do
                                        {
                                            number++;
                                            d.sb = MathPlus.RoundDown((m_beff - 2.0 * edgeDistance) / (number - 1), -1);
                                            anchorCount = req_anchor_count_per_qm * (m_beff / 1000.0) / number;
                                            d.sa = MathPlus.RoundDown(1000.0 / anchorCount, -1);
                                        } while (d.sa < NormativeSpacingShearReinf);
                                    }
                                }
                                else
                                {
                                    isFixed = false;
                                }
                            } while (isFixed);

                            d.ny = number;
                        }
                    }
                    else
                    {
                        d.sb = m_sb;
                        double sem = 1000.0 / d.sb;
                        double anchorCount = req_anchor_count_per_qm / sem;
                        
                        if (m_SlabWidthOption != ESlabWidthOption.Exactly)
                        {
                            double edgeDistance = GetEdgeDistance(da);
                            // Given sb: the count across is the number of whole sb steps between
                            // the edge distances plus one.
                            int number = MathPlus.RoundDown<int>((m_beff - 2.0 * edgeDistance) / m_sb) + 1;
                            anchorCount = (m_beff / 1000.0) * req_anchor_count_per_qm / number;


                            if (m_alignment == EAnchorAlignment.Parallel && number * d.sb > m_beff - 40)
                            {
                                // A parallel layout wider than beff − 40 may drop one anchor if
                                // the rest still fit and cover sem; otherwise the diameter is
                                // skipped.
                                if (number - 1 >= (sem) && (number - 1) * d.sb <= m_beff - 40)
                                {
                                    number--;
                                }
                                else 
                                {
                                    continue; 
                                }
                            }
                            d.ny = number;
                        }

                        // sa follows the per-row demand and never exceeds sa_max.
                        d.sa = MathPlus.RoundDown(Math.Min(1000.0 / anchorCount, sa_max), -1);
                    }
                }
                else
                {
                    d.sa = m_sa;

                    if (m_SbLikeSa)
                    {
                        d.sb = d.sa;
                        // Given sa with a square grid: se anchors per metre along, and the count
                        // across must meet the demand or the diameter is skipped.
                        double se = 1000.0 / d.sa;
                        double anchorCount = 1000.0 / d.sb;
                        if (m_SlabWidthOption != ESlabWidthOption.Exactly)
                        {
                            double edgeDistance = GetEdgeDistance(da);
                            d.ny = MathPlus.RoundDown<int>((m_beff - 2.0 * edgeDistance) / d.sb) + 1;
                            if (m_alignment == EAnchorAlignment.Parallel)
                            {
                                // Parallel rows keep at least sa + 20 free at the edges.
                                d.ny = MathPlus.RoundDown<int>((m_beff - Math.Max(2.0 * edgeDistance, m_sa + 20)) / d.sb) + 1;
                            }
                            anchorCount = d.ny;
                            if (se * anchorCount < (m_beff / 1000.0) * req_anchor_count_per_qm - eps)
                            {
                                continue;
                            }
                        }
                        else
                        {
                            if (se * anchorCount < req_anchor_count_per_qm - eps)
                            {
                                continue;
                            }
                        }
                    }
                    else if (m_sb <= 0)
                    {
                        double se = 1000.0 / d.sa;
                        // Given sa only: ver is anchors needed per metre across, and sb follows
                        // from it, capped by sb_max.
                        double ver = req_anchor_count_per_qm / se;
                        d.sb = MathPlus.RoundDown(Math.Min(1000.0 / ver, sb_max), -1);
                        if (m_SlabWidthOption != ESlabWidthOption.Exactly)
                        {
                            ver = m_beff / 1000.0 * req_anchor_count_per_qm / se;
                            d.sb = MathPlus.RoundDown((m_beff / ver), -1);
                            double edgeDistance = GetEdgeDistance(da);

                            int number = MathPlus.RoundDown<int>((m_beff - 2.0 * edgeDistance) / d.sb) + 1;
                            // Raises the count across to at least ver, the anchors needed over
                            // beff per row.
                            for (; number < ver; number++) { };

                            d.sb = MathPlus.RoundDown((m_beff - 2.0 * edgeDistance) / (number - 1), -1);
                            while (d.sb > sb_max)
                            {
                                number++;
                                d.sb = MathPlus.RoundDown((m_beff - 2.0 * edgeDistance) / (number - 1), -1);
                            }
                            if (m_alignment == EAnchorAlignment.Parallel)
                            {
                                d.sb = Math.Min(d.sb, MathPlus.RoundDown((m_beff - 20) / number, -1));
                            }
                            d.ny = number;
                        }
                    }
                    else
                    {
                        d.sb = m_sb;
                        double sem = 1000.0 / d.sa;
                        double erv = 1000.0 / d.sb;
                        if (m_SlabWidthOption != ESlabWidthOption.Exactly)
                        {
                            double edgeDistance = GetEdgeDistance(da);
                            d.ny = MathPlus.RoundDown<int>((m_beff - 2.0 * edgeDistance) / d.sb) + 1;
                            erv = d.ny;
                            // Both spacings given: the demand becomes per metre of beff, so it
                            // compares with anchors per metre along times the count across.
                            req_anchor_count_per_qm = req_anchor_count_per_qm * m_beff / 1000.0;
                        }

                        if (sem * erv < req_anchor_count_per_qm - eps)
                        {
                            continue;
                        }
                    }
                }

                // Only candidates within 6 · da and the maxima, with tolerance eps, enter the
                // list.
                if (d.sa >= NormativeSpacingShearReinf - eps && d.sb >= NormativeSpacingShearReinf - eps)
                {
                    if (d.sa <= sa_max + eps && d.sb <= sb_max + eps)
                    {
                        distances.Add(d);
                    }
                }
            }

            // CompareTo orders candidates by fewest anchors per m², then by smaller diameter.
            distances.Sort();

            Reporting.WriteLine();
            Reporting.WriteLine("--- Ankerabstände je Ankerdurchmesser");
            foreach (AnchorDistance d in distances)
            {
                Reporting.WriteLine(string.Format("da = {0} mm; sa = {1:0} mm; sb = {2:0} mm; asw,prov = {3:0}", d.dA, d.sa, d.sb, d.a_sw_prov));
            }

            // Anker wählen
            AnchorDistance? ad = null;

            // Takes the first candidate in sorted order whose diameter SetStudAvailable left
            // enabled.
            for (int i = 0; i < distances.Count; i++)
            {
                if (Math.Abs(distances[i].dA - 10) < 0.001 && m_select10)
                {
                    ad = distances[i];
                    break;
                }

                if (Math.Abs(distances[i].dA - 12) < 0.001 && m_select12)
                {
                    ad = distances[i];
                    break;
                }

                if (Math.Abs(distances[i].dA - 14) < 0.001 && m_select14)
                {
                    ad = distances[i];
                    break;
                }

                if (Math.Abs(distances[i].dA - 16) < 0.001 && m_select16)
                {
                    ad = distances[i];
                    break;
                }

                if (Math.Abs(distances[i].dA - 18) < 0.001 && m_select18)
                {
                    ad = distances[i];
                    break;
                }

                if (Math.Abs(distances[i].dA - 20) < 0.001 && m_select20)
                {
                    ad = distances[i];
                    break;
                }

                if (Math.Abs(distances[i].dA - 24) < 0.001 && m_select24)
                {
                    ad = distances[i];
                    break;
                }

                if (Math.Abs(distances[i].dA - 25) < 0.001 && m_select25)
                {
                    ad = distances[i];
                    break;
                }
            }

            if (ad != null)
            {
                m_sa = ad.Value.sa;
                m_sb = ad.Value.sb;
                m_dA = ad.Value.dA;
                m_ny = ad.Value.ny;
                m_a_sw_prov = ad.Value.a_sw_prov;
                if (m_SlabWidthOption != ESlabWidthOption.Exactly)
                {
                    // Example: ny 4, sa 200 and 12 mm give 2262 per metre of beff; with beff 1200
                    // that becomes 1885 per m².
                    this.m_a_sw_prov = this.m_a_sw_prov / (this.m_beff / 1000);
                }
                const double anchorDistance = 2000;

                int SemIst = 5;
                int rows = MathPlus.RoundUp<int>(anchorDistance / m_sa / SemIst);
            }
            else
            {
                m_sa = 0;
                m_sb = 0;
                m_dA = 0;
                m_ny = 0;
                m_a_sw_prov = 0;
                // Error code 20 is set, yet the method still returns true; only the lookup failure
                // above returns false.
                m_ErrorCode = 20;
                Reporting.WriteLine("*** keine Anker gefunden ***");
                Reporting.WriteLine();
            }

            Reporting.WriteLine();
            Reporting.WriteLine("--- gewälter Ankerdurchmesser und Ankerabstände");
            Reporting.WriteLine(string.Format("da = {0} mm; sa = {1:0} mm; sb = {2:0} mm", m_dA, m_sa, m_sb));

            return true;
        }

        /// <summary>
        /// Runs only when a diameter was chosen. It fixes the first anchor offset L and the end
        /// xEnd of the anchored zone, counts rows, splits them into elements through the strategy
        /// and, when a position service exists, places studrails and counts those on this slab's
        /// side.
        /// </summary>
        private void CreateHDBSElements()
        {
            if (m_dA > 0)
            {
                double xStart;

                // L = t/3 + sa: t 300 and sa 200 give 300.
                double L = m_t - (2.0 * this.m_t / 3.0) + this.m_sa;

                if (m_SupportType == ESupportType.IntermediatesSupports)//t is first
                {
                    L = this.m_sa;
                }

                // With dm 250, lA 2000 and L equal to t, xEnd is 2000 and xEnd/sa + 0.5 = 10.5
                // before rounding up.
                double xEnd = Math.Max(0.5 * m_dm, this.m_lA) + ((m_t - L) / 2.0);
                xStart = m_sa;
                int rows = MathPlus.RoundUp<int>(xEnd / xStart + 0.5);


                // Parallel anchors are counted across beff at spacing sb instead of along the
                // span.
                if (m_alignment == EAnchorAlignment.Parallel)
                {
                    xStart = m_sb;
                    rows = MathPlus.RoundDown<int>(beff / xStart);
                    if (m_SlabWidthOption != ESlabWidthOption.Exactly)
                    {
                        double edgeDistance = GetEdgeDistance(m_dA);
                        rows = Math.Max(1, MathPlus.Round<int>((m_beff - 2.0 * edgeDistance) / m_sb) + 1);
                        // The count from SetAnchorDistance, when set, overrides the width
                        // estimate.
                        if (m_ny > -1)
                        {
                            rows = m_ny;
                        }
                    }
                }

                List <int> rowRemains = m_AnchorCountsStrategy.GetAnchorCounts(rows, this.m_min_nL, this.m_max_nL);

                int anchorCount = 0;

                Reporting.WriteLine();
                Reporting.WriteLine("--- Elemente");
                for (int rowRemain = 0; rowRemain < rowRemains.Count; rowRemain++)
                {
                    // Example: 12 mm, 3 anchors at 200 gives "HDB-S-12/<m_ha>-3/600
                    // (100/200/200/100)"; more than 4 anchors give a form like "(100/5x200/100)"
                    // for 6.
                    string element = string.Format("HDB-S-{0}/{1}-{2}/{3}", m_dA, m_ha, rowRemains[rowRemain], rowRemains[rowRemain] * xStart);
                    element += string.Format(" ({0:0}", xStart / 2.0);

                    if (rowRemains[rowRemain] <= 4)
                    {
                        for (int i = 1; i < rowRemains[rowRemain]; i++)
                        {
                            element += string.Format("/{0:0}", xStart);
                        }
                    }
                    else
                    {
                        element += string.Format("/{0}x{1:0}", rowRemains[rowRemain] - 1, xStart);
                    }

                    element += string.Format("/{0:0})", xStart / 2.0);

                    m_ElementsOnRail.Add(element);
                    anchorCount = anchorCount + rowRemains[rowRemain];
                    Reporting.WriteLine(element);
                }

                if (StudrailPositionService != null)
                {
                    int nx;
                    switch (m_alignment)
                    {
                        case EAnchorAlignment.Plumb:
                            // Count across for the plumb layout; other width options take ny from
                            // SetAnchorDistance.
                            nx = Math.Max(1, MathPlus.Round<int>(m_beff / m_sb));
                            if (m_SlabWidthOption != ESlabWidthOption.Exactly)
                            {
                                GetEdgeDistance(m_dA);
                                nx = m_ny;
                            }
                            // Right-slab instances call Create and left-slab instances call Add
                            // with the same arguments.
                            if (!m_isLeftSlab)
                            {
                                StudrailPositionService.Create(m_alignment, L, m_sa, m_sb, xEnd, beff, anchorCount, nx);
                            }
                            else
                            {
                                StudrailPositionService.Add(m_alignment, L, m_sa, m_sb, xEnd, beff, anchorCount, nx);
                            }
                            break;

                        case EAnchorAlignment.Parallel:
                            if (!m_isLeftSlab)
                            {
                                StudrailPositionService.Create(m_alignment, L, m_sa, m_sb, xEnd, beff, anchorCount, anchorCount);
                            }
                            else
                            {
                                StudrailPositionService.Add(m_alignment, L, m_sa, m_sb, xEnd, beff, anchorCount, anchorCount);
                            }
                            break;
                    }

                    if (StudrailPositionService.ListOfStudrailPositions.Count > 0)
                    {
                        m_StudrailPositions = StudrailPositionService.ListOfStudrailPositions[0];

                        // The left slab counts positions with X below 0 and the right slab those
                        // at 0 or more.
                        if (m_isLeftSlab)
                        {
                            for (int i = 0; i < m_StudrailPositions.PositionList.Count; i++)
                            {
                                if (m_StudrailPositions.PositionList[i].InsertPoint.X < 0)
                                {
                                    m_SumElementsCount = m_SumElementsCount + 1;
                                }
                            }
                        }
                        else
                        {
                            for (int i = 0; i < m_StudrailPositions.PositionList.Count; i++)
                            {
                                if (m_StudrailPositions.PositionList[i].InsertPoint.X >= 0)
                                {
                                    m_SumElementsCount = m_SumElementsCount + 1;
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Set Stud HD-S as available
        /// </summary>
        public override void SetStudAvailable()
        {
            // A diameter stays enabled only if already selected, allowed by AV and dm exceeds its
            // threshold: 139.99 for 10 to 16, 154.99 for 18, 204.99 for 20 and 339.99 for 25;
            // m_select24 is not changed here.
            m_select10 = AV[(byte)10] && m_select10 && m_dm > 139.99;
            m_select12 = AV[(byte)12] && m_select12 && m_dm > 139.99;
            m_select14 = AV[(byte)14] && m_select14 && m_dm > 139.99;
            m_select16 = AV[(byte)16] && m_select16 && m_dm > 139.99;
            m_select18 = AV[(byte)18] && m_select18 && m_dm > 154.99;
            m_select20 = AV[(byte)20] && m_select20 && m_dm > 204.99;
            m_select25 = AV[(byte)25] && m_select25 && m_dm > 339.99;
        }

        protected override void Calculation()
        {
            // A declined beff question ends the run before any value is computed.
            if (!PointLoadSlabWidthNotEqualBPlusDm())
            {
                return;
            }

            // k is capped at 2, which applies for dm ≤ 200. For dm 250, k is 1.894, and with rhoL
            // 0.5, fck 30 and beff 1000 the formula gives 116,800, so the minimum of about 125,000
            // governs.
            double k = Math.Min(1 + Math.Sqrt(200.0 / this.m_dm), 2.0);
            m_VRdc = (preFactorCRdc /*CRdc*/ / 1.5) * k * Math.Pow(m_rhoL * m_fck, 1.0 / 3.0) * m_dm * m_beff;

            SetVminValue(k);

            m_VRdc = Math.Max(m_VRdc, m_VRdc_min);
            DoReporting();

            switch (m_shearReinforcementInputType)
            {
                case EShearReinforcementInputType.Calculation:
                    Calculation_Aswreq();
                    break;
                case EShearReinforcementInputType.InputAswReq:
                    Input_Aswreq();
                    break;
                case EShearReinforcementInputType.InputVd:
                    Input_Vd(true);
                    break;
            }

            Reporting.WriteLine();
        }

        /// <summary>
        /// Reduces the support force to the design forces, checks them against VRdc and the
        /// point-load and compression limits, sets cot θ, derives the required area and the anchor
        /// layout, then fixes the anchored length lA and the force Vda beyond it before creating
        /// elements.
        /// </summary>
        private void Calculation_Aswreq()
        {
            double anchorTiefe = m_t / 3.0;
            switch (m_SupportType)
            {
                case ESupportType.EndSupport:
                    anchorTiefe = m_t / 3.0;
                    break;
                case ESupportType.IntermediatesSupports:
                    anchorTiefe = m_t / 2.0;
                    break;
            }

            // Example: Ad 300000, t 300 (depth 100), dm 250, load 0.02 and beff 1000 give Vdc =
            // 300000 − 350 · 20 = 293000 and Vdmax = 298000.
            m_Vdc = m_Ad - ((anchorTiefe + m_dm) * m_DistributedGdQd * m_beff);

            Reporting.WriteLine();
            Reporting.WriteLine("--- Bemessungsquerkraft für den Nachweis OHNE Querkraftbewehrung");
            Reporting.WriteLine(string.Format("Vd,c = {0:0.#} N", m_Vdc));

            m_Vdmax = m_Ad - (anchorTiefe * m_DistributedGdQd * m_beff);

            Reporting.WriteLine();
            Reporting.WriteLine("--- Bemessungsquerkraft für den Nachweis MIT Querkraftbewehrung");
            Reporting.WriteLine(string.Format("Vd,max = {0:0.#} N", m_Vdmax));

            if (m_Vdc > m_VRdc)
            {
                m_IsReinforcementNessessary = true;

                if (Math.Abs(m_PointGdQd) > 0.001 && m_PointA < 2.0 * m_dm)
                {
                    double nue = GetNueValue();
                    // Example: beff 1000, dm 250, nue 0.675 and fcd 17 give 1,434,375.
                    m_VRd_max_Pointloadlt2d = 0.5 * m_beff * m_dm * nue * m_fcd;

                    if (m_Vdmax > m_VRd_max_Pointloadlt2d)
                    {
                        Reporting.WriteLine();
                        m_ErrorCode = 10;
                        Reporting.WriteLine("*** maximale mögliche Tragfähigkeit für auflagernahe Einzellast überschritten ***");
                        Reporting.WriteLine();

                        return;
                    }
                }

                Reporting.WriteLine();
                Reporting.WriteLine("--- Neigung Druckstrebenwinkel Theta");
                // A zero or negative cot θ means none was entered, so one is derived from VRd,cc. If Vdmax
                // is at most VRd,cc, the value is negative or infinite; the clamp then moves it
                // into the range 1.2 to 3.0.
                if (m_cotTheta <= 0)
                {
                    // Example: fck 30, beff 1000 and z 225 give VRd,cc 167,778; against Vdmax
                    // 298000 the ratio is 0.563, so cot θ = 1.2 / 0.437 = 2.746.
                    this.m_VRdcc = 0.24 * Math.Pow(m_fck, 1.0 / 3.0) * this.m_beff * m_z;
                    m_cotTheta = 1.2 / (1 - (this.m_VRdcc / m_Vdmax));
                    Reporting.WriteLine(string.Format("VRd,cc = {0:0.#} N", m_VRdcc));
                }
                m_cotTheta = Math.Max(cotThetaMin, Math.Min(m_cotTheta, cotThetaMax));

                // Every path sets θ from the clamped cot θ before deriving the anchor angle.
                m_Theta_RAD = Math.Atan(1 / m_cotTheta);

                Reporting.WriteLine(string.Format("cot Theta = {0:0.####} N", m_cotTheta));

                SetcotThetaHDBSValue();

                SetNueValues();

                // With z 225, nue1 0.75, fcd 17 and cot θ 2.746, the denominator is 3.110 and
                // VRdc_max is about 922,400.
                m_VRdc_max = 1.0 * m_z * m_beff * m_nue1 * m_fcd / (m_cotTheta + (1.0 / m_cotTheta));

                Reporting.WriteLine();
                Reporting.WriteLine("--- Bemessungswert des Widerstands des Betondruckfeldes");
                Reporting.WriteLine(string.Format("VRdc, max = {0:0.#} N", m_VRdc_max));

                if (m_Vdmax > m_VRdc_max)
                {
                    if (!m_IscotThetaInput)
                    {
                        // Solves cot θ + 1/cot θ = z·beff·nue1·fcd / Vdmax so that VRdc_max equals
                        // Vdmax, and keeps the larger clamped root; since the left side is at
                        // least 2, a ratio of 2 or less has no root and the check below fails.
                        double hilfsWert = 1.0 * m_z * m_beff * m_nue1 * m_fcd / m_Vdmax;

                        if (hilfsWert * hilfsWert / 4.0 - 1.0 > 0.0)
                        {
                            double value1 = hilfsWert / 2.0 + Math.Sqrt(hilfsWert * hilfsWert / 4.0 - 1.0);
                            double value2 = hilfsWert / 2.0 - Math.Sqrt(hilfsWert * hilfsWert / 4.0 - 1.0);
                            value1 = Math.Max(cotThetaMin, Math.Min(cotThetaMax, value1));
                            value2 = Math.Max(cotThetaMin, Math.Min(cotThetaMax, value2));
                            m_cotTheta = Math.Max(value1, value2);
                            m_Theta_RAD = Math.Atan(1 / m_cotTheta);

                            SetcotThetaHDBSValue();

                            m_VRdc_max = 1.0 * m_z * m_beff * m_nue1 * m_fcd / (m_cotTheta + (1.0 / m_cotTheta));

                            Reporting.WriteLine();
                            Reporting.WriteLine("--- Neigung Druckstrebenwinkel Theta (Vdmax = VRdc_max)");
                            Reporting.WriteLine(string.Format("cot Theta = {0:0.####} N", m_cotTheta));
                            Reporting.WriteLine(string.Format("VRdc, max = {0:0.#} N", m_VRdc_max));
                        }
                    }

                    if (m_Vdmax > m_VRdc_max)
                    {
                        Reporting.WriteLine();
                        m_ErrorCode = 10;
                        Reporting.WriteLine("*** maximale mögliche Tragfähigkeit überschritten ***");
                        Reporting.WriteLine();

                        return;
                    }
                }

                Calculation_Aswmin();
                
                // Continuing the example, cot θHDBS 3.143 gives 293000 / (225 · 434.78 · 3.143 ·
                // 1000) · 10⁶ = 953, above the minimum of 876.
                m_req_As_sw_m2 = Math.Max(m_Vdc / (m_z * m_fsd * m_cotThetaHDBS * m_beff) * 1000000.0, m_min_As_sw_m2);

                Reporting.WriteLine();
                Reporting.WriteLine("--- erforderliche Anker-Bewehrung pro m²");
                Reporting.WriteLine(string.Format("req_As_sw_m2 = {0} mm²/m²", m_req_As_sw_m2));

                if (!SetAnchorDistance(m_req_As_sw_m2))
                {
                    return;
                }

                // Ankerabstände - Abhängigkeit vom Längsbewehrungsgrad rho_L und des Bemessungswert der Querkraft am Auflageranschnitt Vd in u.EC2.1 Glg. 9.2
                m_req_As_sw = (m_Vdc * m_sa * m_sb) / (m_z * m_fsd * m_cotThetaHDBS * m_beff);
                // Inverts the circle area: 113.1 mm² gives 12 mm.
                m_req_dA = Math.Sqrt(4.0 * m_req_As_sw / Math.PI);

                if (m_SlabWidthOption == ESlabWidthOption.Exactly)
                {
                    // Both forms are anchor count per metre times bar area, z, fsd and cot θHDBS:
                    // one from the grid area sa · sb over beff, the other from ny anchors per row
                    // at spacing sa.
                    m_VRds = Math.PI / 4.0 * Math.Pow(m_dA, 2.0) * m_z * m_fsd * m_cotThetaHDBS / (m_sa * m_sb) * m_beff;
                }
                else
                {
                    m_VRds = m_ny * Math.PI / 4.0 * Math.Pow(m_dA, 2.0) * m_z * m_fsd * m_cotThetaHDBS / m_sa;
                }

                Reporting.WriteLine();
                Reporting.WriteLine("--- Bemessungswert des Widerstands der HDB");
                Reporting.WriteLine(string.Format("VRds = {0:0.#} N", m_VRds));

                // Example: 0.5 · 300000 · 3.143 / 434.78 = 1084 mm².
                m_AsVd = (0.5 * m_Ad * m_cotThetaHDBS) / m_fsd;

                Reporting.WriteLine();
                Reporting.WriteLine("--- Bewehrung im Zuggurt infolge Querkraft bauseits");
                Reporting.WriteLine(string.Format("AsVd = {0:0.#} mm²", m_AsVd));

                // lA and Vda are fixed before CreateHDBSElements, which reads lA for xEnd; a line
                // load, a point load or distributed load alone each set them differently.
                if (Math.Abs(m_LineGdQd) > 0.0001)
                {
                    m_lA = m_LineA;
                    m_Vda = Math.Abs(m_Ad - (m_DistributedGdQd * m_beff * (m_lA + anchorTiefe)) - (m_LineGdQd * m_beff));
                    m_IsShearReinforcementRequiredOutsideOfTheArea = m_Vda > m_VRdc;
                }
                else if (Math.Abs(m_PointGdQd) > 0.0001)
                {
                    m_lA = m_PointA;
                    m_Vda = Math.Abs(m_Ad - (m_DistributedGdQd * m_beff * (m_lA + anchorTiefe)) - m_PointGdQd);
                    m_IsShearReinforcementRequiredOutsideOfTheArea = m_Vda > m_VRdc;
                }
                else if (Math.Abs(m_DistributedGdQd) > 0.0001)
                {
                    // Length where Vdc has dropped to VRdc: (293000 − 125000) / 20 = 8400, capped
                    // at 35 · m_h.
                    m_lA = Math.Max(0.0, (m_Vdc - m_VRdc) / (m_DistributedGdQd * m_beff));
                    m_Vda = m_VRdc;

                    if (m_lA > 35.0 * m_h)
                    {
                        m_lA = 35.0 * m_h;
                        m_Vda = Math.Abs(m_Ad - (m_DistributedGdQd * m_beff * (m_lA + anchorTiefe)));
                        m_IsShearReinforcementRequiredOutsideOfTheArea = true;
                    }
                }
                else
                {
                    m_lA = 35.0 * m_h;
                    m_Vda = m_Ad;
                    m_IsShearReinforcementRequiredOutsideOfTheArea = true;
                }

                CreateHDBSElements();
            }
            else
            {
                Reporting.WriteLine();
                Reporting.WriteLine("--- Neigung Druckstrebenwinkel Theta");
                if (m_cotTheta <= 0)
                {
                    this.m_VRdcc = 0.24 * Math.Pow(m_fck, 1.0 / 3.0) * this.m_beff * m_z;
                    m_cotTheta = 1.2 / (1 - (this.m_VRdcc / m_Vdmax));
                    Reporting.WriteLine(string.Format("VRd,cc = {0:0.#} N", m_VRdcc));
                }
                m_cotTheta = Math.Max(cotThetaMin, Math.Min(m_cotTheta, cotThetaMax));

                m_Theta_RAD = Math.Atan(1 / m_cotTheta);

                Reporting.WriteLine(string.Format("cot Theta = {0:0.####} N", m_cotTheta));

                // -1 spacings mark the case without reinforcement for later readers.
                m_sa = -1;
                m_sb = -1;

                Reporting.WriteLine();
                Reporting.WriteLine("*** Keine Schubbewehrung erforderlich ***");
            }
        }

        /// <summary>
        /// fck 30 gives 0.08 · 5.477 / (434.78 · 1.15) · 10⁶ = 876 mm²/m².
        /// </summary>
        protected virtual void Calculation_Aswmin()
        {
            //Updated m_min_As_sw_m2 formula acc. to EC2
            m_min_As_sw_m2 = (0.08 * Math.Sqrt(m_fck) / (m_fsd * 1.15)) * 1000000.0;
        }

        /// <summary>
        /// Finds the support force whose Input_Vd pass gives the entered area per m². It tries the
        /// smallest force that needs reinforcement, then the largest allowed, and bisects between
        /// them, restoring the entered spacings before each pass because SetAnchorDistance
        /// overwrites them.
        /// </summary>
        private void Input_Aswreq()
        {
            if (m_req_As_sw_m2 > 0)
            {
                m_IsReinforcementNessessary = true;

                Calculation_Aswmin();

                Reporting.WriteLine();
                Reporting.WriteLine("--- erforderliche Anker-Bewehrung pro m²");
                Reporting.WriteLine(string.Format("req_As_sw_m2 = {0} mm²/m²", m_req_As_sw_m2));

                // VRdc comes from Calculation, which ran just before.
                m_Ad = m_VRdc + 0.001;

                double req_As_sw_m2Temp = m_req_As_sw_m2;
                double sa_temp = m_sa;
                double sb_temp = m_sb;
                Input_Vd(false);

                // If the minimum area already covers the entered value at the lowest force, that
                // pass stands.
                if (req_As_sw_m2Temp <= m_req_As_sw_m2)
                {
                    if (m_ErrorCode == 0)
                    {
                        CreateHDBSElements();
                    }
                    return;
                }

                m_req_As_sw_m2 = req_As_sw_m2Temp;

                m_sa = sa_temp;
                m_sb = sb_temp;

                if (!m_IscotThetaInput)
                {
                    // 1.2 makes cot θ + 1/cot θ smallest within the clamp range (2.033), so
                    // VRdc_max is largest.
                    m_cotTheta = 1.2;
                }

                SetNueValues();
                m_VRdc_max = 1.0 * m_z * m_beff * m_nue1 * m_fcd / (m_cotTheta + (1.0 / m_cotTheta));
                m_Ad = m_VRdc_max - 0.001;
                Input_Vd(false);

                // Even the highest allowed force yields less than the entered area, so error code
                // 10 ends the search.
                if (req_As_sw_m2Temp > m_req_As_sw_m2)
                {
                    Reporting.WriteLine();
                    m_ErrorCode = 10;
                    Reporting.WriteLine("*** maximale mögliche Tragfähigkeit überschritten ***");
                    Reporting.WriteLine();

                    return;
                }

                m_req_As_sw_m2 = req_As_sw_m2Temp;

                // Example: bounds 124999 and 922429 start at 523714; the interval halves each
                // pass, so about 27 passes bring it under 0.01.
                double lower = m_VRdc - 1.0;
                double upper = m_VRdc_max + 1.0;
                m_Ad = ((upper - lower) / 2.0) + lower;

                while (Math.Abs((upper - lower)) > 0.01)
                {
                    if (!m_IscotThetaInput)
                    {
                        // Resetting cot θ lets each pass derive it for its own force.
                        m_cotTheta = -1.0;
                    }

                    m_sa = sa_temp;
                    m_sb = sb_temp;
                    Input_Vd(false);

                    // Too much area means the force is too high, so the upper bound moves down;
                    // otherwise the lower bound moves up.
                    if (req_As_sw_m2Temp < m_req_As_sw_m2)
                    {
                        upper = m_Ad;
                        m_Ad -= ((m_Ad - lower) / 2.0);
                    }
                    else
                    {
                        lower = m_Ad;
                        m_Ad = ((upper - m_Ad) / 2.0) + m_Ad;
                    }
                }

                if (m_ErrorCode == 0)
                {
                    CreateHDBSElements();
                }
            }
            else
            {
                Reporting.WriteLine();
                Reporting.WriteLine("*** Keine Schubbewehrung erforderlich ***");
            }
        }

        /// <summary>
        /// Same checks and layout as Calculation_Aswreq, but it starts with Clear, uses Ad
        /// unreduced as both Vdc and Vdmax, skips the point-load limit and lA, and creates elements
        /// only when asked, so the bisection builds them once at its end.
        /// </summary>
        private void Input_Vd(bool doCreateHDBSElements)
        {
            Clear();

            double k = Math.Min(1 + Math.Sqrt(200.0 / m_dm), 2.0);
            m_VRdc = (preFactorCRdc/*CRdc*/ / 1.5)* k * Math.Pow(m_rhoL * m_fck, (1.0 / 3.0)) * m_dm * m_beff;

            SetVminValue(k);

            m_VRdc = Math.Max(m_VRdc, m_VRdc_min);

            double anchorTiefe = m_t / 3.0;

            switch (m_SupportType)
            {
                case ESupportType.EndSupport:
                    anchorTiefe = m_t / 3.0;
                    break;
                case ESupportType.IntermediatesSupports:
                    anchorTiefe = m_t / 2.0;
                    break;
            }

            m_Vdc = m_Ad;

            Reporting.WriteLine();
            Reporting.WriteLine("--- Bemessungsquerkraft für den Nachweis OHNE Querkraftbewehrung");
            Reporting.WriteLine(string.Format("Vd,c = {0:0.#} N", m_Vdc));

            m_Vdmax = m_Ad;

            Reporting.WriteLine();
            Reporting.WriteLine("--- Bemessungsquerkraft für den Nachweis MIT Querkraftbewehrung");
            Reporting.WriteLine(string.Format("Vd,max = {0:0.#} N", m_Vdmax));

            if (m_Vdc > m_VRdc)
            {
                m_IsReinforcementNessessary = true;

                Reporting.WriteLine();
                Reporting.WriteLine("--- Neigung Druckstrebenwinkel Theta");

                if (m_cotTheta <= 0)
                {
                    this.m_VRdcc = 0.24 * Math.Pow(m_fck, 1.0 / 3.0) * this.m_beff * m_z;
                    m_cotTheta = 1.2 / (1 - (this.m_VRdcc / m_Vdmax));
                    Reporting.WriteLine(string.Format("VRd,cc = {0:0.#} N", m_VRdcc));
                }
                m_cotTheta = Math.Max(cotThetaMin, Math.Min(m_cotTheta, cotThetaMax));
                
                m_Theta_RAD = Math.Atan(1 / m_cotTheta);

                Reporting.WriteLine(string.Format("cot Theta = {0:0.####} N", m_cotTheta));

                SetcotThetaHDBSValue();

                SetNueValues();

                m_VRdc_max = 1.0 * m_z * m_beff * m_nue1 * m_fcd / (m_cotTheta + (1.0 / m_cotTheta));

                Reporting.WriteLine();
                Reporting.WriteLine("--- Bemessungswert des Widerstands des Betondruckfeldes");
                Reporting.WriteLine(string.Format("VRdc, max = {0:0.#} N", m_VRdc_max));
                if (m_Vdmax > m_VRdc_max)
                {
                    if (!m_IscotThetaInput)
                    {
                        double hilfsWert = 1.0 * m_z * m_beff * m_nue1 * m_fcd / m_Vdmax;

                        if (hilfsWert * hilfsWert / 4.0 - 1.0 > 0.0)
                        {
                            double value1 = hilfsWert / 2.0 + Math.Sqrt(hilfsWert * hilfsWert / 4.0 - 1.0);
                            double value2 = hilfsWert / 2.0 - Math.Sqrt(hilfsWert * hilfsWert / 4.0 - 1.0);
                            value1 = Math.Max(cotThetaMin, Math.Min(cotThetaMax, value1));
                            value2 = Math.Max(cotThetaMin, Math.Min(cotThetaMax, value2));
                            m_cotTheta = Math.Max(value1, value2);
                            m_Theta_RAD = Math.Atan(1 / m_cotTheta);

                            SetcotThetaHDBSValue();

                            m_VRdc_max = 1.0 * m_z * m_beff * m_nue1 * m_fcd / (m_cotTheta + (1.0 / m_cotTheta));

                            Reporting.WriteLine();
                            Reporting.WriteLine("--- Neigung Druckstrebenwinkel Theta (Vdmax = VRdc_max)");
                            Reporting.WriteLine(string.Format("cot Theta = {0:0.####} N", m_cotTheta));
                            Reporting.WriteLine(string.Format("VRdc, max = {0:0.#} N", m_VRdc_max));
                        }
                    }

                    if (m_Vdmax > m_VRdc_max)
                    {
                        Reporting.WriteLine();
                        m_ErrorCode = 10;
                        Reporting.WriteLine("*** maximale mögliche Tragfähigkeit überschritten ***");
                        Reporting.WriteLine();

                        return;
                    }
                }

                Calculation_Aswmin();
                m_req_As_sw_m2 = Math.Max(m_Vdc / (m_z * m_fsd * m_cotThetaHDBS * m_beff) * 1000000.0, m_min_As_sw_m2);

                Reporting.WriteLine();
                Reporting.WriteLine("--- erforderliche Anker-Bewehrung pro m²");
                Reporting.WriteLine(string.Format("req_As_sw_m2 = {0} mm²/m²", m_req_As_sw_m2));

                if (!SetAnchorDistance(m_req_As_sw_m2))
                {
                    return;
                }

                // Ankerabstände - Abhängigkeit vom Längsbewehrungsgrad rho_L und des Bemessungswert der Querkraft am Auflageranschnitt Vd in u.EC2.1 Glg. 9.2
                m_req_As_sw = (m_Vdc * m_sa * m_sb) / (m_z * m_fsd * m_cotThetaHDBS * m_beff);
                m_req_dA = Math.Sqrt(4.0 * m_req_As_sw / Math.PI);

                if (m_SlabWidthOption == ESlabWidthOption.Exactly)
                {
                    m_VRds = (Math.PI / 4.0) * Math.Pow(m_dA, 2.0) * m_z * m_fsd * m_cotThetaHDBS / (m_sa * m_sb) * m_beff;
                }
                else
                {
                    m_VRds = m_ny * Math.PI / 4.0 * Math.Pow(m_dA, 2.0) * m_z * m_fsd * m_cotThetaHDBS / m_sa;
                }

                Reporting.WriteLine();
                Reporting.WriteLine("--- Bemessungswert des Widerstands der HDB");
                Reporting.WriteLine(string.Format("VRds = {0:0.#} N", m_VRds));

                m_AsVd = (0.5 * m_Ad * m_cotThetaHDBS) / m_fsd;

                Reporting.WriteLine();
                Reporting.WriteLine("--- Bewehrung im Zuggurt infolge Querkraft bauseits");
                Reporting.WriteLine(string.Format("AsVd = {0:0.#} mm²", m_AsVd));

                if (doCreateHDBSElements)
                {
                    CreateHDBSElements();
                }
            }
            else
            {
                Reporting.WriteLine();
                Reporting.WriteLine("--- Neigung Druckstrebenwinkel Theta");
                if (m_cotTheta <= 0)
                {
                    this.m_VRdcc = 0.24 * Math.Pow(m_fck, 1.0 / 3.0) * this.m_beff * m_z;
                    m_cotTheta = 1.2 / (1 - (this.m_VRdcc / m_Vdmax));
                    Reporting.WriteLine(string.Format("VRd,cc = {0:0.#} N", m_VRdcc));
                }
                m_cotTheta = Math.Max(cotThetaMin, Math.Min(m_cotTheta, cotThetaMax));

                m_Theta_RAD = Math.Atan(1 / m_cotTheta);

                Reporting.WriteLine(string.Format("cot Theta = {0:0.####} N", m_cotTheta));

                m_sa = -1;
                m_sb = -1;

                Reporting.WriteLine();
                Reporting.WriteLine("*** Keine Schubbewehrung erforderlich ***");
            }
        }

        /// <summary>
        /// RefAtBoxOuterEdge gives 50 and Exactly gives 0; other options look up the second grade
        /// number and the truncated diameter, so C30/37 with 16 mm gives 170, and any pair not
        /// listed, such as 24 mm, falls to 310.
        /// </summary>
        protected virtual double GetEdgeDistance(double da)
        {
            switch (m_SlabWidthOption)
            {
                case ESlabWidthOption.RefAtBoxOuterEdge:
                    return 50;
                case ESlabWidthOption.Exactly:
                    return 0;
                default:
                    string pattern = "C *(\\d{2}) *\\/ *(\\d{2})";
                    Match match = Regex.Match(Concrete, pattern);
                    switch (match.Groups[2].Value)
                    {
                        case "25":
                        case "30":
                            switch ((int)da)
                            {
                                case 10:
                                    return 120;
                                case 12:
                                    return 150;
                                case 14:
                                    return 170;
                                case 16:
                                    return 200;
                                case 18:
                                    return 230;
                                case 20:
                                    return 250;
                                case 25:
                                    return 310;
                            }
                            break;

                        case "37":
                            switch ((int)da)
                            {
                                case 10:
                                    return 110;
                                case 12:
                                    return 130;
                                case 14:
                                    return 150;
                                case 16:
                                    return 170;
                                case 18:
                                    return 190;
                                case 20:
                                    return 210;
                                case 25:
                                    return 260;
                            }
                            break;

                        case "45":
                        case "50":
                            switch ((int)da)
                            {
                                case 10:
                                    return 90;
                                case 12:
                                    return 110;
                                case 14:
                                    return 130;
                                case 16:
                                    return 150;
                                case 18:
                                    return 170;
                                case 20:
                                    return 190;
                                case 25:
                                    return 230;
                            }
                            break;

                        case "55":
                        case "60":
                            switch ((int)da)
                            {
                                case 10:
                                    return 80;
                                case 12:
                                    return 100;
                                case 14:
                                    return 120;
                                case 16:
                                    return 130;
                                case 18:
                                    return 150;
                                case 20:
                                    return 170;
                                case 25:
                                    return 210;
                            }
                            break;
                    }
                    return 310;
            }
        }

        private void DoReporting()
        {
            // Called once per Calculation, after VRdc and VRdc_min are final.
            Reporting.WriteLine();
            Reporting.WriteLine("--- Bemessungswert des Querkraftwiderstands");
            Reporting.WriteLine(string.Format("VRd,min = {0:0.#} N", m_VRdc_min));
            Reporting.WriteLine(string.Format("VRd = {0:0.#} N", m_VRdc));
        }

        int ICalculationErrorResult.ErrorID
        {
            get { return m_ErrorCode; }
        }

        double IEC2ResultHDBSValues.TauCd
        {
            get { return m_Tau_cd; }
        }

        double IEC2ResultHDBSValues.fcd
        {
            get { return m_fcd; }
        }

        string IEC2ResultHDBSValues.SumElements
        {
            get
            {
                // Merges only consecutive equal elements: [A, A, B] gives "2xA + B", while [A, B,
                // A] stays "A + B + A". The result is cached until Clear empties it.
                if (m_SumElements.Length == 0)
                {
                    for (int i = 0; i <= m_ElementsOnRail.Count - 1; i++)
                    {
                        string element = m_ElementsOnRail[i];
                        int count = 1;
                        for (int n = i + 1; n <= m_ElementsOnRail.Count - 1; n++)
                        {
                            if (element != m_ElementsOnRail[n])
                            {
                                break;
                            }

                            count++;
                        }
                        if (count > 1)
                        {
                            element = string.Format("{0}x{1}", count, element);
                            i = i + count - 1;
                        }
                        if (m_SumElements.Length > 0)
                        {
                            m_SumElements += " + ";
                        }
                        m_SumElements += element;
                    }
                }
                return m_SumElements;
            }
        }

        int IEC2ResultHDBSValues.SumElementsCount
        {
            get
            {
                // Returns 0 while the summary is empty or no studrail positions were taken.
                if (m_SumElements.Length == 0 || m_StudrailPositions == null)
                {
                    return 0;
                }

                return m_SumElementsCount;
            }
        }

        bool IEC2ResultHDBSValues.IsShearReinforcementRequiredOutsideOfTheArea
        {
            get { return m_IsShearReinforcementRequiredOutsideOfTheArea; }
        }

        double IEC2ResultHDBSValues.cotThetaHDBS
        {
            get { return m_cotThetaHDBS; }
        }

        double IEC2ResultHDBSValues.CRdc
        {
            // Fixed 0.15 / 1.5 = 0.1.
            get { return 0.15 / 1.5; }
        }

        double IEC2ResultHDBSValues.k
        {
            // Recomputed from the current dm on each read.
            get { return Math.Min(1 + Math.Sqrt(200.0 / this.m_dm), 2.0); }
        }
        
        double IEC2ResultHDBSValues.c
        {
            get { return 0.5; }
        }

        double IEC2ResultHDBSValues.VRdcc
        {
            get { return this.m_VRdcc; }
        }

        double IEC2ResultHDBSValues.V1
        {
            get { return this.m_nue1; }
        }

        double IEC2ResultHDBSValues.V2
        {
            get { return this.m_nue2; }
        }

        double IEC2ResultHDBSValues.a_sw_req
        {
            get { return this.m_req_As_sw_m2; }
        }

        public double min_As_sw_m2
        {
            get { return this.m_min_As_sw_m2; }
        }

        /// <summary>
        /// One candidate of diameter and spacings; ny is the count across, or -1 when the branch
        /// did not set it.
        /// </summary>
        private struct AnchorDistance : IComparable<AnchorDistance>
        {
            public double sa;
            public double sb;
            public double dA;
            public int ny;

            private double m_a_sw_prov;

            public double a_sw_prov
            {
                get
                {
                    // -1 flags a candidate without spacings.
                    if (this.sa == 0.0 || this.sb == 0.0)
                    {
                        return -1.0;
                    }

                    // Example: 250 × 250 with 12 mm gives 16 per m² · 113.1 = 1810; with ny 4 and
                    // sa 250, 4 · 4 anchors give the same.
                    double anchorsPerArea = 1000000.0 / (this.sa * this.sb);
                    if (this.ny > 0)
                    {
                        anchorsPerArea = 1000.0 / this.sa * this.ny;
                    }

                    return anchorsPerArea * Math.PI / 4.0 * Math.Pow(this.dA, 2.0);
                }
            }

            /// <summary>
            /// Gibt eine <see cref="System.String">String</see> zurück, welche das aktuelle <see cref="System.Object">Object</see> enthält.
            /// </summary>
            /// <returns></returns>
            public override string ToString()
            {
                return string.Format("da = {0} mm; sa = {1:0} mm; sb = {2:0} mm; asw,prov = {3:0}", this.dA, this.sa, this.sb, this.a_sw_prov);
            }

            public int CompareTo(AnchorDistance other)
            {
                // A 200 × 200 grid at 25 per m² sorts before a 150 × 200 grid at 33.3, whatever
                // the diameters.
                double a = 1000000.0 / (this.sa * this.sb);
                int val = a.CompareTo(1000000.0 / (other.sa * other.sb));

                if (val == 0)
                {
                    val = this.dA.CompareTo(other.dA);
                }

                return val;
            }
        }
    }
}
