/*
 * Presents the dynamic-load inputs of the current position to the view and writes edits back into
 * Position.Loads.DynamicLoad. Values are exposed as strings: getters format the model value, in
 * the point-load unit for the VEd values, and setters parse the text and write only when the
 * number differs from the stored value. The design code decides what is shown. setDesignCode sets
 * the tab and VEd-min visibility from the design code service, and fireCalcOptionSourceUpdate
 * picks the calculation-options page from the position's design code and unit case.
 * ModelPropertyChanged reruns these steps when the model reports a new model, design code or unit
 * case.
 */
namespace SOLRITO.ViewModel
{
    using System;
    using System.ComponentModel;
    using System.Windows;
    using SOLRITO.Contracts;
    using SOLRITO.Project;
    using SellaVia.Common;
    using SellaVia.Measurement;

    /// <summary>
    /// ViewModel class for the dynamic loads
    /// </summary>
    public class DynamicLoadsViewModel : ViewModelBase
    {
        /// <summary>
        /// Design code taken from DesignCodeService in setDesignCode; its ID selects the visibility
        /// values.
        /// </summary>
        private DesignCode _DCode;
        /// <summary>
        /// Calculation-options page, chosen by fireCalcOptionSourceUpdate only for the "HDB + DIN
        /// 1045-1" code outside unit cases 1 and 5.
        /// </summary>
        private static readonly Uri DEFAULT_CALCOPTION_PAGE = new Uri("pack://application:,,,/HDB.Windows;component/Pages/Loads/dynamicCalcOptions.xaml");
        /// <summary>
        /// Page bound through calcOption_Source; starts as the empty page and changes only inside
        /// fireCalcOptionSourceUpdate, so its notification fires only on a real change.
        /// </summary>
        private Uri calcOptionSource = ViewModelBase.EMPTY_PAGE;

        #region member-fields
        /// <summary>
        /// Until setDesignCode runs, both visibility fields hold default(Visibility), which is
        /// Visible.
        /// </summary>
        private Visibility _isTabItem;
        private Visibility _isVisibleVEdMin;

        #endregion member-fields

        #region ctor

        /// <summary>
        /// ViewModel constructor
        /// </summary>
        public DynamicLoadsViewModel()
        {
            // Without a design code service no visibility or page is computed here; the fields
            // keep their defaults until ModelPropertyChanged calls setDesignCode.
            if (DesignCodeService != null)
            {
                this.setDesignCode();
            }
        }

        /// <summary>
        /// Maps the design code ID to the tab and VEd-min visibility, then refreshes the options
        /// page. "HDB + DIN 1045-1" shows both, "ÖNorm97" shows the tab but collapses VEd min, and
        /// every other ID collapses the tab and leaves _isVisibleVEdMin as it was. Only isTabItem
        /// gets a change notification here.
        /// </summary>
        private void setDesignCode()
        {
            // The cast needs the service to hand out a DesignCode; any other type makes it throw
            // InvalidCastException.
            _DCode = (DesignCode)DesignCodeService.Code;
            switch (_DCode.ID)
            {
                case "HDB + DIN 1045-1":
                        _isVisibleVEdMin = Visibility.Visible;
                        _isTabItem = Visibility.Visible;
                        OnPropertyChanged("isTabItem");
                    break;
                case "ÖNorm97":
                        _isVisibleVEdMin = Visibility.Collapsed;
                        _isTabItem = Visibility.Visible;
                        OnPropertyChanged("isTabItem");
                    break;
                case "DIN 1045-1":
                case "PL":
                case "CZ":
                case "BS":
                case "HUN":
                case "ESP":
                    _isTabItem = Visibility.Collapsed;
                    OnPropertyChanged("isTabItem");
                    break;
                default:
                    _isTabItem = Visibility.Collapsed;
                    OnPropertyChanged("isTabItem");
                    break;
            }
            // The page choice reads Position.Common.DesignCode rather than _DCode.ID.
            fireSourceUpdate();
        }

        #endregion ctor

        #region private

        /// <summary>
        /// A unit change alters how every value is converted and labelled, so the whole view is
        /// refreshed through OnUpdate.
        /// </summary>
        protected override void OnMeasurementUnitChanged(string propertyName)
        {
            this.OnUpdate();
        }

        /// <summary>
        /// Set model property changed
        /// </summary>
        /// <param name="sender">sender</param>
        /// <param name="e">event arguments</param>
        public override void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {

            // A new model or design code recomputes visibility and page before OnUpdate refreshes
            // the bindings. A unit-case change affects only the two percentage values and the
            // options page. A change of dynLoadIncreasePercent re-reads LoadIncreasePercent_Value.
            // Any other name is ignored.
            switch (e.PropertyName)
            {
                case "IModel":
                    this.setDesignCode();
                    this.OnUpdate();
                    break;
                case "Common.DesignCode":
                    this.setDesignCode();
                    this.OnUpdate();
                    break;
                case "Common.UnitCase":
                    this.OnPropertyChanged("LoadIncreasePercent_Value");
                    this.OnPropertyChanged("ReductionFactor_Value");
                    this.fireSourceUpdate();
                    break;
                case "DynamicLoads.dynLoadIncreasePercent":
                    this.OnPropertyChanged("LoadIncreasePercent_Value");
                    break;
                default:
                    break;
            }
        }

        #endregion private

        #region UI-Elements

        /// <summary>
        /// Gets the pointload partganularity related measureUnit string
        /// </summary>
        public string PointLoadMeasureUnit
        {
            // Wraps the point-load unit symbol in brackets; a symbol "kN" gives "[kN]".
            get { return string.Format("[{0}]", MeasurementService.PointloadUnit.Symbol); }
        }

        /// <summary>
        /// Gets the DynamicLoads Header
        /// </summary>
        public string DynamicLoads_Header
        { 
            get { return Ressource.LoadRessource.DynamicLoads; }
        }

        /// <summary>
        /// Gets description of VEd max
        /// </summary>
        public string VEdMax_Description
        { 
            get { return Ressource.LoadRessource.DynamicLoad; }
        }

        /// <summary>
        /// Gets VEd max VarNameWrapper
        /// </summary>
        public IVarNameWrapper VEdMax
        {
            get { return VarNameService["DynamicLoads.VEdMax"]; }
        }

        /// <summary>
        /// Gets or sets the max Dynamic load
        /// </summary>
        public string VEdMax_Value
        {
            get
            {
                // The model converts VEdMax into the point-load unit; GiveRelevantDecimalPlaces
                // turns the number into display text.
                return GiveRelevantDecimalPlaces(Position.Loads.DynamicLoad.get_VEdMax(this.MeasurementService.PointloadUnit));
            }
            set
            {
                double tmpDouble = 0.0;
                // Text that double.TryParse rejects under the current culture is dropped; the
                // model keeps its old value and nothing is raised.
                if (double.TryParse(value, out tmpDouble))
                {
                    // The comparison uses the same unit as the write, so entering the stored
                    // number again causes no model write.
                    if(Position.Loads.DynamicLoad.get_VEdMax(this.MeasurementService.PointloadUnit) != tmpDouble)
                    {
                        Position.Loads.DynamicLoad.set_VEdMax(this.MeasurementService.PointloadUnit, tmpDouble);
                    }
                }
            }
        }

        /// <summary>
        /// Gets description of VEd min
        /// </summary>
        public string VEdMin_Description
        { 
            get { return Ressource.LoadRessource.DynamicLoad; }
        }

        /// <summary>
        /// Gets VEd min VarNameWrapper
        /// </summary>
        public IVarNameWrapper VEdMin
        {
            get { return VarNameService["DynamicLoads.VEdMin"]; }
        }

        /// <summary>
        /// Gets or sets the min Dynamic load
        /// </summary>
        public string VEdMin_Value
        {
            get
            {
                // Same conversion as VEdMax_Value, in the point-load unit.
                return GiveRelevantDecimalPlaces(Position.Loads.DynamicLoad.get_VEdMin(this.MeasurementService.PointloadUnit));
            }
            set
            {
                double tmpDouble = 0.0;
                // Unparseable text is dropped and an unchanged number is not written, as for
                // VEdMax.
                if (double.TryParse(value, out tmpDouble))
                {
                    if(Position.Loads.DynamicLoad.get_VEdMin(this.MeasurementService.PointloadUnit) != tmpDouble)
                    {
                        Position.Loads.DynamicLoad.set_VEdMin(this.MeasurementService.PointloadUnit, tmpDouble);
                    }
                }
            }
        }

        /// <summary>
        /// Gets description of Load Increase
        /// </summary>
        public string LoadIncreasePercent_Description
        { 
            get { return Ressource.LoadRessource.LoadIncrease; }
        }

        /// <summary>
        /// Gets LoadIncrease VarNameWrapper
        /// </summary>
        public IVarNameWrapper LoadIncreasePercent 
        {
            get { return VarNameService["DynamicLoads.dynLoadIncreasePercent"]; }
        }

        /// <summary>
        /// Gets or sets the Load increase percentage
        /// </summary>
        public string LoadIncreasePercent_Value
        {
            // The percentage is stored and shown without unit conversion, unlike the VEd values.
            get { return GiveRelevantDecimalPlaces(Position.Loads.DynamicLoad.dynLoadIncreasePercent); }
            set 
            {
                double tmpDouble = 0.0;
                if (double.TryParse(value, out tmpDouble))
                {
                    if(Position.Loads.DynamicLoad.dynLoadIncreasePercent != tmpDouble)
                    {
                        Position.Loads.DynamicLoad.dynLoadIncreasePercent = tmpDouble;
                    }
                }
            }
        }

        /// <summary>
        /// Gets load increase percent's  Visibility
        /// </summary>
        public bool LoadIncrease_Visible
        {
            get
            {
                // Hidden only for "SIA 262:2013 03", by exact, case-sensitive comparison;
                // ReductionFactor_Visible is its complement, so exactly one of the two is true for
                // any code.
                return !Position.Common.DesignCode.Equals("SIA 262:2013 03");
            }
        }

        /// <summary>
        /// Gets description of Reduction facor
        /// </summary>
        public string ReductionFactor_Description
        { 
            get { return Ressource.LoadRessource.ReductionFactor; }
        }

        /// <summary>
        /// Gets ReductionFactor VarNameWrapper
        /// </summary>
        public IVarNameWrapper ReductionFactor 
        {
            // Uses the same variable-name key as LoadIncreasePercent.
            get { return VarNameService["DynamicLoads.dynLoadIncreasePercent"]; }
        }

        /// <summary>
        /// Gets or sets the Reduction factor
        /// </summary>
        public string ReductionFactor_Value
        {
            // Reads and writes the same dynLoadIncreasePercent model value as
            // LoadIncreasePercent_Value; which of the two fields the view shows follows the two
            // _Visible properties.
            get { return GiveRelevantDecimalPlaces(Position.Loads.DynamicLoad.dynLoadIncreasePercent); }
            set 
            {
                double tmpDouble = 0.0;
                if (double.TryParse(value, out tmpDouble))
                {
                    if(Position.Loads.DynamicLoad.dynLoadIncreasePercent != tmpDouble)
                    {
                        Position.Loads.DynamicLoad.dynLoadIncreasePercent = tmpDouble;
                    }
                }
            }
        }
        /// <summary>
        /// Gets reduction factor's Visibility
        /// </summary>
        public bool ReductionFactor_Visible
        {
            get
            {
                return Position.Common.DesignCode.Equals("SIA 262:2013 03");
            }
        }

        /// <summary>
        /// Gets the IsVisibleVEdMin
        /// </summary>
        public Visibility isVisibleVEdMin
        {
            get { return _isVisibleVEdMin; }
        }

        /// <summary>
        /// Gets the isTabItem
        /// </summary>
        public Visibility isTabItem
        {
            get { return _isTabItem; }
        }

        #region Source Update handling

        /// <summary>
        /// Gets the calcOption source
        /// </summary>
        public Uri calcOption_Source
        {
            get { return this.calcOptionSource; }
        }

        /// <summary>
        /// Called from setDesignCode and on unit-case changes; it passes on to the options page
        /// refresh.
        /// </summary>
        private void fireSourceUpdate()
        {
            this.fireCalcOptionSourceUpdate();
        }

        private void fireCalcOptionSourceUpdate()
        {
            Uri source = ViewModelBase.EMPTY_PAGE;
            // Example: code "HDB + DIN 1045-1" with unit case 3 gives DEFAULT_CALCOPTION_PAGE;
            // unit case 1 or 5, or any other code, gives EMPTY_PAGE.
            if (Position.Common.DesignCode == "HDB + DIN 1045-1")
            {
                if (1 == Position.Common.UnitCase || Position.Common.UnitCase == 5)
                {
                    source = EMPTY_PAGE;
                }
                else
                {
                    source = DEFAULT_CALCOPTION_PAGE;
                }
            }
            else
            {
                source = EMPTY_PAGE;
            }

            // Uri compares by value, so switching between two cases that map to the same page
            // raises no notification and the frame is not reloaded.
            if (this.calcOptionSource != source)
            {
                this.calcOptionSource = source;
                this.OnPropertyChanged("calcOption_Source");
            }
        }

        #endregion Source Update handling

        #endregion UI-Elements
    }
}
