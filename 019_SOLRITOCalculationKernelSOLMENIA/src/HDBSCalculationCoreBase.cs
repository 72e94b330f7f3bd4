/*
 * Holds the input parameters, loads and result state for an HDBS stud-rail calculation on one slab
 * side, and runs that calculation through Start. Start clears the report, resets the result fields
 * through Clear, re-initialises the stud rail position service only when the slab is not the left
 * one, then calls the virtual Calculation hook. It then derives Status.OK from whether m_ErrorCode
 * is still zero. The reporting, position and availability services are fetched lazily and cached
 * in fields. Anchor diameter flags set through Set_select_dA can be narrowed by SetStudAvailable
 * against the availability lookup, which Get_Stud_ha_ld initialises with the computed anchor
 * height.
 */
using System;
using System.ComponentModel;
using System.Collections.Generic;
using SellaVia.TestWriter.Contracts;
using SOLRITO.Project;
using DescriptionAttribute = System.ComponentModel.DescriptionAttribute;
using SOLRITO.Contracts;
using static SOLRITO.Calculation.Kernel.EnumDictionary;
using ASFrame.Extensions;
using SOLRITO.Contracts.HDBS;
using SellaVia.Common;

namespace SOLRITO.Calculation.Kernel.SOLMENIA
{
    /// <summary>
    /// Base for HDBS calculations: derived classes put their work in Calculation and report
    /// failures through m_ErrorCode, which Start turns into the status.
    /// </summary>
    internal abstract class HDBSCalculationCoreBase
        : ICalculationErrorResult, ISetStudAvailable, ICalculationResultsHDBSValues, ICalculationResults
    {
        /// <summary>
        /// isLeftSlab is kept for the whole lifetime and decides in Start whether the shared stud
        /// rail position service is reset before a run.
        /// </summary>
        public HDBSCalculationCoreBase(IApplicationService serviceContainer,
		    IServiceProvider serviceProvider, bool isLeftSlab)
        {
            this.serviceContainer = serviceContainer;
            this.serviceProvider = serviceProvider;
            m_isLeftSlab = isLeftSlab;
        }

        #region Properties
        public event IRequesting.RequestingEventHandler Requesting;
        public event PropertyChangedEventHandler PropertyChanged;
        protected Status m_Status = new Status();
        protected bool m_isLeftSlab;
        private IApplicationService serviceContainer;
        protected bool m_isRepeated;
        /// <summary>
        /// Chooses the rounding branch in Get_Stud_ha_ld; when true, a clear height ending near
        /// half a centimetre is kept exactly, otherwise it is rounded to a value ending in 5.
        /// </summary>
        protected bool m_ha_aufrunden = true;
        protected bool m_isDataWritingBack;
        protected int m_ErrorCode;

        [NonSerialized]
        private IReportingService m_Reporting;
        private IStudrailPositionService m_StudrailPositionService;

        protected clsHDB_Availability av;
        protected IServiceProvider serviceProvider;

        [Description("automatische Ankerauswahl")]
        public bool IsdAauto
        {
            get { return m_IsdAauto; }
            set { m_IsdAauto = value; }
        }
        [Description("ist 1,0 m streifen")]
        public ESlabWidthOption SlabWidthOption
        {
            get { return m_SlabWidthOption; }
            set { m_SlabWidthOption = value; }
        }
        [Description("Ausrichtung der Leisten")]
        public EAnchorAlignment Alignment
        {
            get { return m_alignment; }
            set { m_alignment = value; }
        }

        // Liste der Elementbezeichnungen auf einer Leiste :
        protected List<string> m_ElementsOnRail = new List<string>();

        [Description("Liste der Elementbezeichnungen auf einer Leiste")]
        public IList<string> ElementsOnRail
        {
            get { return m_ElementsOnRail; }
        }

        /// <summary>
        /// Created through the factory on first access and reused afterwards; Start clears it
        /// before every run.
        /// </summary>
        protected IReportingService Reporting
        {
            get {
                if (m_Reporting == null) {
                    m_Reporting = ReportingServiceFactory.GetReportingService();
                }
                return m_Reporting;
            }
        }

        /// <summary>
        /// Returns null when no service container was given, which is why Start checks for null
        /// before using it. serviceContainer must also implement IServiceProvider, or the cast
        /// throws.
        /// </summary>
        protected IStudrailPositionService StudrailPositionService
        {
            get {
                if (m_StudrailPositionService == null && serviceContainer != null) {
                    m_StudrailPositionService = ((IServiceProvider)serviceContainer)
                        .GetService<IStudrailPositionService>();
                }
                return m_StudrailPositionService;
            }
        }

        /// <summary>
        /// Resolved once from serviceProvider and cached; it is indexed by anchor diameter in
        /// SetStudAvailable and initialised with m_ha in Get_Stud_ha_ld.
        /// </summary>
        protected clsHDB_Availability AV {
            get {
                if (av == null) {
                    av = serviceProvider
                        .GetService<clsHDB_Availability>();
                }
                return av;
            }
        }

        protected double m_h;
        protected double m_co;
        protected double m_cu;
        /// <summary>
        /// Anchor height in mm, computed by Get_Stud_ha_ld from the clear height h - co - cu.
        /// </summary>
        protected int m_ha;
        protected bool m_IsdAauto;

        protected ESlabWidthOption m_SlabWidthOption;
        protected string concrete;
        protected bool m_select10 = false;
        protected bool m_select12 = false;
        protected bool m_select14 = false;
        protected bool m_select16 = false;
        protected bool m_select18 = false;
        protected bool m_select20 = false;
        protected bool m_select24 = false;
        protected bool m_select25 = false;
        protected EAnchorAlignment m_alignment;

        /// <summary>
        /// Default upper limit of anchors per element, exposed and changeable through max_nL.
        /// </summary>
        protected int m_max_nL = 10;

        [Description("Ist Durchstanzbewehrung erforderlich")]
        public bool IsReinforcementNessessary
        {
            get { return m_IsReinforcementNessessary; }
        }

        protected bool m_IsReinforcementNessessary = false;

        [Description("Einfügepunkte der Leisten")]
        public IStudrailPositions StudrailPositions
        {
            get { return m_StudrailPositions; }
        }

        protected IStudrailPositions m_StudrailPositions;

        [Description("Art der Elemente")]
        public string StudrailType
        {
            // Constant type tag, the same for every instance of this class.
            get { return "HDBS"; }
        }

        eHDBArt m_HDBArt;

        #endregion Properties

        #region ICalculationResults Members

        public IStatus Status
        {
            get { return m_Status; }
        }

        public bool IsRepeated
        {
            get { return m_isRepeated; }
        }

        public bool IsDataWritingBack
        {
            get { return m_isDataWritingBack; }
            set { m_isDataWritingBack = value; }
        }

        #endregion ICalculationResults Members

        #region ICalculationResultselectParams Members

        [Description("Betonfestigkeitsklasse")]
        public virtual string Concrete
        {
            get { return concrete; }
            set { concrete = value; }
        }
        [Description("Plattedicke [mm]")]
        public double h
        {
            get { return m_h; }
            set { m_h = value; }
        }
        [Description("obere Betondeckung [mm]")]
        public double co
        {
            get { return m_co; }
            set { m_co = value; }
        }
        [Description("untere Betondeckung [mm]")]
        public double cu
        {
            get { return m_cu; }
            set { m_cu = value; }
        }

        [Description("maximale Ankeranzahl pro Element")]
        public int max_nL
        {
            get { return m_max_nL; }
            set { m_max_nL = value; }
        }

        [Description("2er+3er Elemente oder Komplettelemente")]
        public eHDBArt HDBArt
        {
            get { return m_HDBArt; }
            set { m_HDBArt = value; }
        }

        #endregion ICalculationResultselectParams Members

        #region ICalculationResultsLasten Members

        protected double m_DistributedGdQd;

        [Description("Wert der Flächenbelastung [N/mm²]")]
        public double DistributedGdQd
        {
            get { return m_DistributedGdQd; }
            set { m_DistributedGdQd = value; }
        }

        protected double m_LineGdQd;

        [Description("Wert der Linienbelastung [N/mm]")]
        public double LineGdQd
        {
            get { return m_LineGdQd; }
            set { m_LineGdQd = value; }
        }

        protected double m_LineA;

        [Description("Abstand der Linienbelastung vom Auflager [mm]")]
        public double LineA
        {
            get { return m_LineA; }
            set { m_LineA = value; }
        }

        protected double m_PointGdQd;

        [Description("Wert der Punktbelastung [N]")]
        public double PointGdQd
        {
            get { return m_PointGdQd; }
            set { m_PointGdQd = value; }
        }

        protected double m_PointA;

        [Description("Abstand der Punktbelastung vom Auflager [mm]")]
        public double PointA
        {
            get { return m_PointA; }
            set { m_PointA = value; }
        }

        protected double m_PointB;

        [Description("Breite der Punktbelastung [mm]")]
        public double PointB
        {
            get { return m_PointB; }
            set { m_PointB = value; }
        }

        #endregion ICalculationResultsLasten Members

        #region ICalculationResultsBewerten Members

        public virtual void SetStudAvailable()
        {
            // Each listed diameter stays selected only if it was already selected and AV reports
            // it available, so this can only switch flags off, never on.
            m_select10 = AV[10] && m_select10;
            m_select12 = AV[12] && m_select12;
            m_select14 = AV[14] && m_select14;
            m_select16 = AV[16] && m_select16;
            m_select18 = AV[18] && m_select18;
            m_select20 = AV[20] && m_select20;
            m_select25 = AV[25] && m_select25;            
        }

        #endregion ICalculationResultsBewerten Members

        #region ICalculationErrorResult Members

        public int ErrorID
        {
            get { return m_ErrorCode; }
        }
        #endregion Fehlerdefinitionen
        #region Implementation of Calculations

        /// <summary>
        /// Empty here, so a run does no calculation work unless a derived class overrides it.
        /// </summary>
        protected virtual void Calculation()
        {
        }

        /// <summary>
        /// Start calls this before Calculation so that error code, status, element list,
        /// reinforcement flag and rail positions from an earlier run cannot leak into the new
        /// result.
        /// </summary>
        public virtual void Clear()
        {
            m_ErrorCode = 0;
            m_isRepeated = false;
            m_Status.OK = true;
            m_ElementsOnRail.Clear();
            m_IsReinforcementNessessary = false;
            m_StudrailPositions = null;
        }

        public void Start()
        {
            // Reset report
            Reporting.Clear();

            // Clear result values
            Clear();

            // Reset insertion points used for other anchor rails
            if (!m_isLeftSlab && StudrailPositionService != null) {
                StudrailPositionService.Init();
            }

            Calculation();
            
            // Any nonzero error code left by Calculation makes the status not OK; Clear reset the
            // code to zero beforehand.
            m_Status.OK = (m_ErrorCode == 0);
        }
        #endregion Implementation of Calculations
            
		public void Refresh()
		{
        }
        
        /// <summary>
        /// Overwrites all eight diameter flags at once; calling SetStudAvailable afterwards removes
        /// the diameters the availability lookup rejects.
        /// </summary>
        public void Set_select_dA(bool dA10,bool dA12,bool dA14,bool dA16,bool dA18,bool dA20,bool dA24,bool dA25)
        {
            m_select10 = dA10;
            m_select12 = dA12;
            m_select14 = dA14;
            m_select16 = dA16;
            m_select18 = dA18;
            m_select20 = dA20;
            m_select24 = dA24;
            m_select25 = dA25;
        }

        protected virtual void Get_Stud_ha_ld()
		{
            double dif = 0;
            if (m_ha_aufrunden)
            {
                // dif is the fractional part of the clear height in centimetres, e.g. h=225,
                // co=30, cu=30 gives 165 mm, 16.5 cm, dif=0.5.
                dif = (m_h - m_co - m_cu) / 10 - (int)((m_h - m_co - m_cu) / 10);

                // The 0.49 to 0.51 window catches a fraction of about one half despite floating
                // point error; with dif=0.5 from 165 mm, m_ha becomes 165.
                if (dif > 0.49 & dif < 0.51)
                {
                    m_ha = Convert.ToInt32(m_h - m_co - m_cu);
                }
                else
                {
                    // Otherwise rounds to whole centimetres and adds 5: h=200, co=30, cu=30 gives
                    // 140, (int)(145/10)=14, so m_ha=145.
                    m_ha = Convert.ToInt32((int)((m_h - m_co - m_cu + 5) / 10) * 10 + 5);
                }
            }
			else
			{
                // Without rounding up, the same rounding subtracts 5 instead: a clear height of
                // 140 gives 135, and 165 gives (int)(170/10)*10-5=165.
                m_ha = Convert.ToInt32((int)((m_h - m_co - m_cu + 5) / 10) * 10 - 5);
            }

            // The availability lookup is initialised with the new height and this calculation, so
            // AV lookups made after this call reflect the current anchor height.
            AV.Init(m_ha, this);
		}

        protected void OnRequesting(IRequest request)
        {
            // Raised only when a handler is attached; the request is wrapped in RequestEventArgs
            // with this object as sender.
            if (Requesting != null) {
                Requesting(this, new RequestEventArgs(request));
            }
        }
    }
}
