/*
 * Extends the earthquake view model with inputs for the ETAD design code: an earthquake zone
 * drop-down with two entries and a soil-pressure (sigma0) field with an automatic option. Unlike
 * the base class, it reads and writes the project position directly, taking the variable-name and
 * measurement services from the application service locator. The zone index, the punching force
 * visibility and the position's IsLoadDin4149 flag are tied together: index 1 means visible and
 * true, and index 0 means hidden and false. The controller sets Sigma0_Visibility and
 * IsSigma0Input_Enabled and announces them through OnPropertyChanged.
 */
using ASFrame.Extensions;
using ASFrame.Formula;
using ASFrame.Windows.ViewModels;
using SOLRITO.Contracts;
using SOLRITO.Project;
using SellaVia.Math;
using SOLRITO.ViewModel.Ressource;
using System.Collections;
using System.Collections.Generic;
using System.Windows;

namespace SOLRITO.ViewModel
{
    public class EarthquakeViewModelETAD : EarthquakeViewModel
    {
        /// <summary>
        /// Both operands are built from the variable names the service returns for these keys, so
        /// those keys must resolve when this constructor runs. The zone list is filled last because
        /// it reads IsPunchingShearforceVisible, which still holds the base default of false here,
        /// so the index starts at 0.
        /// </summary>
        public EarthquakeViewModelETAD(HDBPosition position)
            : base()
        {
            m_earthquakeZoneList = new List<string>();
            m_varnameService = ApplicationServices.GetInstance().GetService<IVarNameService>();
            m_position = position;
            m_measurementService = ApplicationServices.GetInstance().GetService<AppMeasureUnit>();
            m_sigma0Formula = new VarnameOperand()
            {
                Name = m_varnameService["StaticLoad.Sigma0"].Name,
                Index = m_varnameService["StaticLoad.Sigma0"].Index
            };
            m_PunchingShearforceEarthquakeVarname = new VarnameOperand()
            {
                Name = m_varnameService["StaticLoad.PunchingShearforceEarthquake"].Name,
                Index = m_varnameService["StaticLoad.PunchingShearforceEarthquake"].Index
            };
            fillEarthquakeZoneList();
        }

        #region Members
        protected static readonly System.ComponentModel.PropertyChangedEventArgs m_isSigma0VisibleArgs = new System.ComponentModel.PropertyChangedEventArgs("Sigma0_Visibility");
        protected static readonly System.ComponentModel.PropertyChangedEventArgs m_isSigma0AutoVisibleArgs = new System.ComponentModel.PropertyChangedEventArgs("IsSigma0Auto_Visible");
        protected static readonly System.ComponentModel.PropertyChangedEventArgs m_isSigma0InputEnabledArgs = new System.ComponentModel.PropertyChangedEventArgs("IsSigma0Input_Enabled");
        protected static readonly System.ComponentModel.PropertyChangedEventArgs m_earthquakeZoneIndexArgs = new System.ComponentModel.PropertyChangedEventArgs("EarthquakeZone_Index");
        protected static readonly System.ComponentModel.PropertyChangedEventArgs m_earthquakeZoneListArgs = new System.ComponentModel.PropertyChangedEventArgs("EarthquakeZone_List");

        private List<string> m_earthquakeZoneList;
        private int m_earthquakeZoneIndex;
        private IVarNameService m_varnameService;
        private HDBPosition m_position;
        private AppMeasureUnit m_measurementService;
        /// <summary>
        /// Starts collapsed. Only the controller's CheckSigma0 or a zone change makes the field
        /// visible.
        /// </summary>
        private Visibility sigma0Visibility = Visibility.Collapsed;
        private bool m_isSigma0AutoVisible = false;

        private readonly IOperand m_sigma0Formula;
        private readonly IOperand m_PunchingShearforceEarthquakeVarname;

        #endregion

        #region Properties

        /// <summary>
        /// Ties the zone choice to the visibility: showing the punching force selects index 1 and
        /// hiding it selects index 0. The index field is written directly, not through
        /// EarthquakeZone_Index, because that setter assigns this property again and would loop
        /// back here.
        /// </summary>
        public override bool IsPunchingShearforceVisible
        {
            get
            {
                return base.IsPunchingShearforceVisible;
            }
            set
            {
                if (base.IsPunchingShearforceVisible != value)
                {
                    base.IsPunchingShearforceVisible = value;
                    firePropertyChangedEvent(m_isPunchingShearforceVisibleArgs);

                    if (value)
                    {
                        m_earthquakeZoneIndex = 1;
                    }
                    else
                    {
                        m_earthquakeZoneIndex = 0;
                    }
                    firePropertyChangedEvent(m_earthquakeZoneIndexArgs);
                    firePropertyChangedEvent(m_earthquakeZoneListArgs);
                }
            }
        }

        /// <summary>
        /// Exposed as a non-generic IList for binding. Entry 0 is "0, 1, 2" and entry 1 is "3".
        /// </summary>
        public IList EarthquakeZone_List
        {
            get
            {
                return m_earthquakeZoneList;
            }
        }

        /// <summary>
        /// Choosing a zone sets three things: the punching force visibility, the sigma0 visibility
        /// and the position's IsLoadDin4149 flag. For example, picking "3" (index 1) makes both
        /// fields visible and sets the flag to true, while picking "0, 1, 2" (index 0) collapses
        /// them and clears it. The index notification comes from the IsPunchingShearforceVisible
        /// setter when the visibility changes.
        /// </summary>
        public int EarthquakeZone_Index
        {
            get
            {
                return m_earthquakeZoneIndex;
            }
            set
            {
                if (m_earthquakeZoneIndex != value)
                {
                    m_earthquakeZoneIndex = value;
                    IsPunchingShearforceVisible = m_earthquakeZoneIndex == 1 ? true : false;

                    Sigma0_Visibility = m_earthquakeZoneIndex == 1 ? Visibility.Visible : Visibility.Collapsed;

                    m_position.Loads.StaticLoad.IsLoadDin4149 = m_earthquakeZoneIndex == 1 ? true : false;
                }
            }
        }

        /// <summary>
        /// Built from resource strings, so it follows the current language.
        /// </summary>
        public string Sigma0_Description
        {
            get
            {
                return LoadRessource.SoilPressure + " (" + LoadRessource.SeismicDesign + ")";
            }
        }

        public IVarNameWrapper Sigma0
        {
            get
            {
                return m_varnameService["StaticLoad.Sigma0"];
            }
        }

        public IOperand Sigma0Formula
        {
            get
            {
                return m_sigma0Formula;
            }
        }

        /// <summary>
        /// Shown and edited in the current distributed-load unit. Text that does not parse is
        /// ignored, and an equal value is not written back, so retyping the same number leaves the
        /// position untouched.
        /// </summary>
        public string Sigma0_Value
        {
            get
            {
                return m_position.Loads.StaticLoad.get_Sigma0Earthquake(m_measurementService.DistributedloadUnit).FormatString();
            }

            set
            {
                double sigma0Eathquake;
                if (double.TryParse(value, out sigma0Eathquake))
                {
                    if (m_position.Loads.StaticLoad.get_Sigma0Earthquake(m_measurementService.DistributedloadUnit) != sigma0Eathquake)
                    {
                        m_position.Loads.StaticLoad.set_Sigma0Earthquake(m_measurementService.DistributedloadUnit, sigma0Eathquake);
                    }
                }
            }
        }

        /// <summary>
        /// Also announces IsSigma0Input_Enabled, so bindings re-read it together with this flag.
        /// </summary>
        public bool IsSigma0Auto_Visible
        {
            get { return m_isSigma0AutoVisible; }
            set
            {
                if (m_isSigma0AutoVisible != value)
                {
                    m_isSigma0AutoVisible = value;

                    firePropertyChangedEvent(m_isSigma0AutoVisibleArgs);
                    firePropertyChangedEvent(m_isSigma0InputEnabledArgs);
                }
            }
        }

        public string Sigma0Auto_Description
        {
            get
            {
                return HDB_SRessource.Auto;
            }
        }

        /// <summary>
        /// The getter and the setter both use IsSigma0AutoEarthquake.
        /// </summary>
        public bool IsSigma0Auto_Value
        {
            get
            {
                return m_position.Loads.StaticLoad.IsSigma0AutoEarthquake;
            }
            set
            {
                if (m_position.Loads.StaticLoad.IsSigma0AutoEarthquake != value)
                {
                    m_position.Loads.StaticLoad.IsSigma0AutoEarthquake = value;
                    firePropertyChangedEvent(m_isSigma0InputEnabledArgs);
                }
            }
        }

        /// <summary>
        /// Raises no notification by itself. Whoever sets it must call
        /// OnPropertyChanged("IsSigma0Input_Enabled") afterwards, as CheckSigma0 does.
        /// </summary>
        public bool IsSigma0Input_Enabled { get; set; } = false;

        public Visibility Sigma0_Visibility
        {
            get { return sigma0Visibility; }
            set
            {
                if (sigma0Visibility != value)
                {
                    sigma0Visibility = value;
                    firePropertyChangedEvent(m_isSigma0VisibleArgs);
                }
            }
        }

        public IOperand PunchingShearforceEarthquakeVarname
        {
            get
            {
                return m_PunchingShearforceEarthquakeVarname;
            }
        }

        /// <summary>
        /// The symbol is read each time and wrapped in brackets, the same way as the punching-force
        /// unit symbol.
        /// </summary>
        public string DistributedLoadMeasureUnit
        {
            get
            {
                return string.Format("[{0}]", m_measurementService.DistributedloadUnit.Symbol);
            }
        }

        #endregion

        /// <summary>
        /// Lets outside code announce the two properties it sets from outside; any other name is
        /// ignored.
        /// </summary>
        public void OnPropertyChanged(string propertyName)
        {
            if (propertyName == "IsSigma0Input_Enabled")
            {
                firePropertyChangedEvent(m_isSigma0InputEnabledArgs);
            }
            if (propertyName == "Sigma0_Visibility")
            {
                firePropertyChangedEvent(m_isSigma0VisibleArgs);
            }
        }

        #region Functions
        /// <summary>
        /// The list is rebuilt from scratch and the index is derived from the current punching
        /// force visibility, so the two start out consistent.
        /// </summary>
        private void fillEarthquakeZoneList()
        {
            m_earthquakeZoneList.Clear();
            m_earthquakeZoneList.Add("0, 1, 2");
            m_earthquakeZoneList.Add("3");

            m_earthquakeZoneIndex = IsPunchingShearforceVisible ? 1 : 0;
        }

        #endregion
    }
}
