/*
 * Holds the bindable state of the earthquake part of the load input: visibility flags, the
 * constructive-reinforcement checkbox, and the earthquake punching shear force as text with its
 * variable name and point-load unit. It performs no calculation itself. A controller sets these
 * properties from the project position and listens to PropertyChanged to write user edits back.
 * Each setter raises a notification only when the value actually changes, using argument objects
 * cached in static fields.
 */
using ASFrame.WPF.Controls;
using SOLRITO.Contracts;
using SellaVia.Measurement;
using SOLRITO.ViewModel.Ressource;
using System.ComponentModel;

namespace SOLRITO.ViewModel
{
    public class EarthquakeViewModel : AbstractViewModel
    {
        #region Members

        /// <summary>
        /// Built once and shared by all instances, so raising a notification allocates no new event
        /// arguments. Derived classes reuse them too.
        /// </summary>
        protected static readonly System.ComponentModel.PropertyChangedEventArgs m_isConstructiveReinforcementVisibleArgs = new System.ComponentModel.PropertyChangedEventArgs("IsConstructiveReinforcementVisible");
        protected static readonly System.ComponentModel.PropertyChangedEventArgs m_isConstructiveReinforcementArgs = new System.ComponentModel.PropertyChangedEventArgs("IsConstructiveReinforcement");
        protected static readonly System.ComponentModel.PropertyChangedEventArgs m_isPunchingShearforceVisibleArgs = new System.ComponentModel.PropertyChangedEventArgs("IsPunchingShearforceVisible");
        protected static readonly System.ComponentModel.PropertyChangedEventArgs m_punchingShearforceVarnameArgs = new System.ComponentModel.PropertyChangedEventArgs("PunchingShearforceVarname");
        protected static readonly System.ComponentModel.PropertyChangedEventArgs m_punchingShearforceUnitArgs = new System.ComponentModel.PropertyChangedEventArgs("PunchingShearforceUnit");
        /// <summary>
        /// No backing field has this name. It announces the computed PunchingShearforceUnitSymbol
        /// whenever the unit changes.
        /// </summary>
        protected static readonly System.ComponentModel.PropertyChangedEventArgs m_punchingShearforceUnitSymbolArgs = new System.ComponentModel.PropertyChangedEventArgs("PunchingShearforceUnitSymbol");
        protected static readonly System.ComponentModel.PropertyChangedEventArgs m_punchingShearforceArgs = new System.ComponentModel.PropertyChangedEventArgs("PunchingShearforce");

        private bool m_isConstructiveReinforcementVisible;
        private bool m_isConstructiveReinforcement;
        private bool m_isPunchingShearforceVisible;
        private IVarNameWrapper m_punchingShearforceVarname;
        /// <summary>
        /// Starts empty rather than null, so a bound text box shows nothing until a value is
        /// formatted into it.
        /// </summary>
        private string m_punchingShearforce = string.Empty;
        private MeasurementUnit<Pointload> m_punchingShearforceUnit;
        #endregion

        #region Constructors

        public EarthquakeViewModel()
            : base()
        {
        }

        #endregion
        
        #region Properties

        public bool IsConstructiveReinforcementVisible
        {
            get
            {
                return m_isConstructiveReinforcementVisible;
            }
            set
            {
                if (m_isConstructiveReinforcementVisible != value)
                {
                    m_isConstructiveReinforcementVisible = value;
                    firePropertyChangedEvent(m_isConstructiveReinforcementVisibleArgs);
                }
            }
        }

        public bool IsConstructiveReinforcement
        {
            get
            {
                return m_isConstructiveReinforcement;
            }
            set
            {
                if (m_isConstructiveReinforcement != value)
                {
                    m_isConstructiveReinforcement = value;
                    firePropertyChangedEvent(m_isConstructiveReinforcementArgs);
                }
            }
        }

        /// <summary>
        /// The label comes from the resource table, so it follows the current language. It is
        /// virtual so a subclass can supply another label.
        /// </summary>
        public virtual string IsConstructiveReinforcement_Description
        {
            get
            {
                return LoadRessource.DIN4149;
            }
        }

        /// <summary>
        /// Virtual so the ETAD subclass can tie its earthquake zone selection to this flag.
        /// </summary>
        public virtual bool IsPunchingShearforceVisible
        {
            get
            {
                return m_isPunchingShearforceVisible;
            }
            set
            {
                if (m_isPunchingShearforceVisible != value)
                {
                    m_isPunchingShearforceVisible = value;
                    firePropertyChangedEvent(m_isPunchingShearforceVisibleArgs);
                }
            }
        }

        public string PunchingShearforce_Description
        {
            get
            {
                // Fixed German text that is not taken from resources, so a language refresh does
                // not change it.
                return "Durchstanzlast Erdbeben";
            }
        }

        public IVarNameWrapper PunchingShearforceVarname
        {
            get
            {
                return m_punchingShearforceVarname;
            }

            set
            {
                if (m_punchingShearforceVarname != value)
                {
                    m_punchingShearforceVarname = value;
                    firePropertyChangedEvent(m_punchingShearforceVarnameArgs);
                }
            }
        }

        public MeasurementUnit<Pointload> PunchingShearforceUnit
        {
            get
            {
                return m_punchingShearforceUnit;
            }

            set
            {
                if (m_punchingShearforceUnit != value)
                {
                    m_punchingShearforceUnit = value;
                    // The symbol text is derived from the unit, so both names are announced
                    // together.
                    firePropertyChangedEvent(m_punchingShearforceUnitArgs);
                    firePropertyChangedEvent(m_punchingShearforceUnitSymbolArgs);
                }
            }
        }

        public string PunchingShearforceUnitSymbol
        {
            get
            {
                // With no unit yet the label is empty. Otherwise the symbol is wrapped in
                // brackets: a symbol of kN gives "[kN]".
                if (m_punchingShearforceUnit == null)
                {
                    return string.Empty;
                }

                return string.Format("[{0}]", m_punchingShearforceUnit.Symbol);
            }
        }

        /// <summary>
        /// Kept as text, exactly as typed or formatted. The controller parses it and writes the
        /// number back to the position.
        /// </summary>
        public string PunchingShearforce
        {
            get
            {
                return m_punchingShearforce;
            }

            set
            {
                if (m_punchingShearforce != value)
                {
                    m_punchingShearforce = value;
                    firePropertyChangedEvent(m_punchingShearforceArgs);
                }
            }
        }

        #endregion
        /// <summary>
        /// An empty property name asks bindings to re-read every property, so labels taken from
        /// resources pick up the new language.
        /// </summary>
        public void RefreshLanguage()
        {
            firePropertyChangedEvent(new PropertyChangedEventArgs(string.Empty));
        }
    }
}
