using System;
using System.Collections.Generic;
using System.ComponentModel;
using SOLRITO.Contracts;
using SOLRITO.Contracts.HDBS;
using SOLRITO.Project;
using DescriptionAttribute = System.ComponentModel.DescriptionAttribute;

namespace SOLRITO.Calculation.Kernel.SOLMENIA
{
    /// <summary>
    /// Basisklasse für alle HDBS-Berechnungen für den Stahlbetonbau.
    /// </summary>
    /// <remarks>Die Klasse enthält nur gemeinsame Eigenschaften und Methoden.</remarks>
    abstract class HDBSCalculationBase : IDesignCodeCalculation
    {
        IApplicationService serviceContainer;

        #region IRequesting-Member

        /// <summary>
        /// Event zum Anfordern von externen Dienstleistungen für die Kernel.
        /// </summary>
        public event IRequesting.RequestingEventHandler Requesting;

        #endregion IRequesting-Member

        #region Ereignishandler festlegen

        protected bool m_isRepeated;
        protected bool m_isDataWritingBack;
        protected int m_ErrorCode;

        #endregion

        /// <summary>
        /// Liste der Elementbezeichnungen auf einer Leiste
        /// </summary>
        [Description("Liste der Elementbezeichnungen auf einer Leiste")]
        public IList<string> ElementsOnRail
        {
            get
            {
                return null;
            }
        }

        /// <summary>
        /// Ist Durchstanzbewehrung erforderlich
        /// </summary>
        [Description("Ist Durchstanzbewehrung erforderlich")]
        public bool IsReinforcementNessessary
        {
            get
            {
                return m_IsReinforcementNessessary;
            }
        }

        /// <summary>
        /// Einfügepunkte der Leisten
        /// </summary>
        [Description("Einfügepunkte der Leisten")]
        public IStudrailPositions StudrailPositions
        {
            get
            {
                return m_StudrailPositions;
            }
        }

        /// <summary>
        /// Art der Elemente
        /// </summary>
        [Description("Art der Elemente")]
        public string StudrailType
        {
            get
            {
                // The element type is the same fixed value for every variant, because the property
                // is not virtual.
                return "HDBS";
            }
        }

        protected Status m_Status = new Status();

        /// <summary>
        /// Eigenschaft auf den Bemessungsstatus
        /// </summary>
        public IStatus Status
        {
            get { return m_Status; }
        }

        /// <summary>
        /// Abstrakte Eigenschaft auf das Ergebnis
        /// </summary>
        public abstract ICalculationResultsHDBSValues LeftResults
        {
            get;
        }

        /// <summary>
        /// Abstrakte Eigenschaft auf das Ergebnis
        /// </summary>
        public abstract ICalculationResultsHDBSValues RightResults
        {
            get;
        }

        /// <summary>
        /// Prüfung, ob eine Wiederholung der Berechnung erforderlich ist
        /// </summary>
        public bool IsRepeated
        {
            get
            {
                // This is reset to false on every Start, so only the current run's Calculation can
                // set it.
                return m_isRepeated;
            }
        }

        #region PropertyChanged-Member

        /// <summary>
        /// Nofify-Event für die Eigenschaftsänderung
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;

        #endregion PropertyChanged-Member

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="serviceContainer"></param>
        public HDBSCalculationBase(IApplicationService serviceContainer, IServiceProvider serviceProvider)
        {
            this.serviceContainer = serviceContainer;
            this.serviceProvider = serviceProvider;
        }

        public virtual bool IsDataWritingBack
        {
            get
            {
                return m_isDataWritingBack;
            }
            set
            {
                m_isDataWritingBack = value;
            }
        }

        /// <summary>
        /// Start der Berechnung.
        /// * Vorbereitung des Nachweises: Vorbereiten der Variablen
        /// * Abstimmen der Datencontainer
        /// * Start der Bemessung
        /// </summary>
        public void Start()
        {
            // Clearing the report first means it holds only this run's output, framed by the start
            // and end lines.
            Reporting.Clear();
            Reporting.WriteLine("-------------- Calculationstart --------------");
            // SetValues runs before Calculation so each run starts from a zero error code, an OK
            // status, no reinforcement flag and null rail positions. A variant that overrides
            // SetValues has to call the base to keep this reset.
            SetValues();
            Calculation();
            // The status follows only the error code left by Calculation. Any nonzero value,
            // negative included, marks the run as not OK, overriding the true set in SetValues.
            m_Status.OK = m_ErrorCode == 0;
            Reporting.WriteLine("-------------- Calculationend --------------");
        }

        /// <summary>
        /// Berechnung
        /// </summary>
        protected virtual void Calculation()
        {
        }

        /// <summary>
        /// Anwenderproperties
        /// </summary>
        protected virtual void SetValues()
        {
            m_ErrorCode = 0;
            m_isRepeated = false;
            m_Status.OK = true;
            m_IsReinforcementNessessary = false;
            // Rail positions stay null until Calculation assigns them, so a repeated Start never
            // returns positions from an earlier run.
            m_StudrailPositions = null;
        }

        public T GetService<T>()
        {
            throw new NotImplementedException();
        }

        [NonSerialized]
        private SellaVia.TestWriter.Contracts.IReportingService m_Reporting;

        protected SellaVia.TestWriter.Contracts.IReportingService Reporting
        {
            get
            {
                // The reporting service is fetched on first use and then reused. The field is
                // excluded from serialization, so a deserialized instance fetches it again here.
                if (m_Reporting == null)
                {
                    m_Reporting = ReportingServiceFactory.GetReportingService();
                }
                return m_Reporting;
            }
        }

        public object GetService(Type serviceType)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Durchstanzbewehrung erforderlich?
        /// </summary>
        protected bool m_IsReinforcementNessessary;

        /// <summary>
        /// Einfügepunkte der Leisten
        /// </summary>
        protected IStudrailPositions m_StudrailPositions;

        protected IServiceProvider serviceProvider;

        public void Refresh()
        {

        }

        protected void OnRequesting(IRequest request)
        {
            // With no subscribers the request is dropped and no event is raised.
            if (Requesting != null)
            {
                Requesting(this, new RequestEventArgs(request));
            }
        }

        /// <summary>
        /// This overload passes the given sender and args through unchanged, so handlers see the
        /// source of a forwarded request rather than this calculation.
        /// </summary>
        protected void OnRequesting(object sender, RequestEventArgs e)
        {
            if (Requesting != null)
            {
                Requesting(sender, e);
            }
        }

        public void SetStudAvailable()
        {
            throw new NotImplementedException();
        }
    }
}
