/*
 * Backs an options dialog for WPF bindings by copying the current settings out of an
 * OptionsService into private fields when constructed and then exposing them as properties. Label
 * texts come from localized resources, and edits change only the view model's own fields. Several
 * groups of radio-button properties are all derived from one enum field, so a setter raises change
 * notifications for every member of its group. The two calculation options ask for confirmation
 * first and, if accepted, clear cached calculation results. The constructor also builds the list
 * of selectable lattice girder lengths shown in a combo box.
 */
using ASFrame.Extensions;
using ASFrame.WPF.Controls;
using SOLRITO.Contracts;
using SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Extended;
using SOLRITO.Options.Properties;
using SOLRITO.Options.Services;
using SOLRITO.Project;
using System.ComponentModel;
using System.Windows;
using System.Windows.Data;

namespace SOLRITO.Options.ViewModel
{
    /// <remarks>
    /// All properties are decorated with the Value or Description suffix. 
    /// This was done so that the XAML-Bindingfields look like this:
    /// Text="{Binding Width_value}". Binding with name alone, 
    /// would have caused Notify... xaml to find Sorcefield Width...
    /// </remarks>
    internal class OptionsViewModel : AbstractViewModel
    {
        private readonly OptionsService m_optionsService;
        private bool isSearchForProgramUpdates;
        private int m_MaxLatticeGirderLength;
        private bool m_allowDependencySettings;
        /// <summary>
        /// Starts as NEW but is always overwritten from the service in the constructor; both
        /// position-creation radio properties read and write this one field.
        /// </summary>
        private ECreatePositionsWith m_createPositions = ECreatePositionsWith.NEW;
        /// <summary>
        /// Holds the XML captured by SafeActualSettingsCommand; it stays empty until the command
        /// finds a model.
        /// </summary>
        private string safeActualSettingsModel = string.Empty;
        private bool m_setMeasurementsOnDesignCodeChange = true;
        private ProgramStartType programStartType;
        private bool isRegionCLimited1_0d;
        private bool ifPrefabricatedSlabIsToSelectHDBAllowed;
        private bool isCalculationMinimumBarlengthsAccordingBooklet600;
        /// <summary>
        /// Wraps the list of allowed lengths built in the constructor, so the view binds to an
        /// ICollectionView instead of the raw list.
        /// </summary>
        private readonly CollectionViewSource m_MaxLatticeGirderLengthView = new CollectionViewSource();
        private readonly ColorViewModel m_colors;
        private readonly IMeasurementService m_measurementService;
        private readonly IPlusService m_PlusService;

        public OptionsViewModel(OptionsService optionsService)
        {
            m_optionsService = ASFrame.Extensions.GuardExtensions.ThrowIfNull<OptionsService>(optionsService, "optionsService");
            // Used only to get the symbol of the main linear unit for the lattice girder label.
            m_measurementService = SOLRITO.Project.ApplicationServices.GetInstance().GetService<AppMeasureUnit>();
            // May be null; MaxLatticeGirderLength_Visibility checks for that before reading its
            // flags.
            m_PlusService = SOLRITO.Project.ApplicationServices.GetInstance().GetService<IPlusService>();
            m_colors = new ColorViewModel(optionsService, m_PlusService);
            // The values are read once here, so later changes to the service are not reflected in
            // these fields.
            isSearchForProgramUpdates = optionsService.IsSearchForProgramUpdates.Value;
            m_allowDependencySettings = optionsService.AllowDependencySettings.Value;
            m_createPositions = optionsService.CreatePositions.Value;
            m_setMeasurementsOnDesignCodeChange = optionsService.SetMeasurementsOnDesignCodeChange.Value;
            programStartType = optionsService.ProgramStartType.Value;
            isRegionCLimited1_0d = optionsService.OptionsCalculation.LimitZoneC1_0d.Value;
            isCalculationMinimumBarlengthsAccordingBooklet600 = optionsService.OptionsCalculation.CalculationMinimumBarlengthsAccordingBooklet600.Value;
            ifPrefabricatedSlabIsToSelectHDBAllowed = optionsService.OptionsPririra.IfPrefabricatedSlabIsToSelectHDBAllowed.Value;

            SafeActualSettingsCommand = new ActionCommand(SafeActualSettingsCommandAction);

            var maxLatticegrirderLenght = new System.Collections.Generic.List<int>();
            // Builds steps of 200 starting at 400, up to the rounded maximum. For example, a
            // maximum of 1000.4 rounds to 1000 and gives 400, 600, 800 and 1000. A maximum below
            // 400 gives an empty list. Math.Round rounds halves to even, so 1100.5 becomes 1100.
            for (var i = 400; i <= (int)System.Math.Round(m_optionsService.OptionsPririra.MaxSelectableLatticeGirderLength.Value); i += 200)
            {
                maxLatticegrirderLenght.Add(i);
            }

            m_MaxLatticeGirderLengthView.Source = maxLatticegrirderLenght;
            // Rounded the same way but not checked against the list, so a stored value such as 500
            // is kept even though no step matches it.
            m_MaxLatticeGirderLength = (int)System.Math.Round(m_optionsService.OptionsPririra.MaxLatticeGirderLength.Value);
        }

        public bool IsSearchForProgramUpdates
        {
            get
            {
                return isSearchForProgramUpdates;
            }
            set
            {
                isSearchForProgramUpdates = value;
            }
        }

        /// <summary>
        /// Raises a notification only when the value actually changes, so setting the same value
        /// does not cause needless binding updates.
        /// </summary>
        public bool AllowDependencySettings_Value
        {
            get
            {
                return m_allowDependencySettings;
            }
            set
            {
                if (m_allowDependencySettings != value)
                {
                    m_allowDependencySettings = value;
                    firePropertyChanged("AllowDependencySettings_Value");
                }
            }
        }

        /// <summary>
        /// The _Description and _Header properties return localized label texts on every read; they
        /// have no setters and raise no notifications.
        /// </summary>
        public string AllowDependencySettings_Description => Resources.AllowAutoSettingOfValues;

        public string PositionCreation_Header => Resources.PositionCreationHeader;

        public string CreatePositionWithApplyButton_Description => Resources.PositionCreationDefault;
        /// <summary>
        /// This property and CreatePositionWithSeperateButtons_Value are complements over
        /// m_createPositions. Setting either one to true or false picks the enum value, and both
        /// names are raised so the two radio buttons stay in sync.
        /// </summary>
        public bool CreatePositionWithApplyButton_Value
        {
            get
            {
                return m_createPositions == ECreatePositionsWith.OK;
            }
            set
            {
                if (value)
                {
                    m_createPositions = ECreatePositionsWith.OK;
                }
                else
                {
                    m_createPositions = ECreatePositionsWith.NEW;
                }
                firePropertyChanged("CreatePositionWithApplyButton_Value");
                firePropertyChanged("CreatePositionWithSeperateButtons_Value");
            }
        }
        public string CreatePositionWithSeperateButtons_Description => Resources.PositionCreationAlternative;

        public bool CreatePositionWithSeperateButtons_Value
        {
            get
            {
                return m_createPositions == ECreatePositionsWith.NEW;
            }
            set
            {
                if (value)
                {
                    m_createPositions = ECreatePositionsWith.NEW;
                }
                else
                {
                    m_createPositions = ECreatePositionsWith.OK;
                }
                firePropertyChanged("CreatePositionWithSeperateButtons_Value");
                firePropertyChanged("CreatePositionWithApplyButton_Value");
            }
        }

        public string SetMeasurementsOnDesignCodeChange_Description => Resources.SetMeasurementUnitsOnDesignCodeChange;

        public bool SetMeasurementsOnDesignCodeChange_Value
        {
            get { return m_setMeasurementsOnDesignCodeChange; }
            set
            {
                if (!m_setMeasurementsOnDesignCodeChange.Equals(value))
                {
                    m_setMeasurementsOnDesignCodeChange = value;
                    firePropertyChanged("SetMeasurementsOnDesignCodeChange_Value");
                }
            }
        }




        public string Title_Description => Resources.Options;
        /// <summary>
        /// The OK caption is fixed and is not taken from the resources.
        /// </summary>
        public string OKButton_Description => "OK";
        public string CancelButton_Description => Resources.Cancel;


        public string General_Description => Resources.General;

        public string IsSearchForProgramUpdates_Description => Resources.WhenTheProgramStartsAutomaticallySearchFor;

        public string ProgramStart_Description => Resources.ProgramStart;

        public string ProgramStart_Standard_Description => Resources.Standard;

        /// <summary>
        /// The setter acts only on true, because checking another radio button of the group sends
        /// false to this one, and that must not change the stored type. All three names are raised
        /// since one field drives all three IsChecked values.
        /// </summary>
        public bool ProgramStart_Standard_IsChecked
        {
            get
            {
                return programStartType == ProgramStartType.STANDARD;
            }
            set
            {
                if (value)
                {
                    programStartType = ProgramStartType.STANDARD;
                    firePropertyChanged("ProgramStart_Standard_IsChecked");
                    firePropertyChanged("ProgramStart_LastSetting_IsChecked");
                    firePropertyChanged("ProgramStart_UserDefined_IsChecked");
                }
            }
        }
     
        public string ProgramStart_LastSetting_Description => Resources.LastSetting;

        /// <summary>
        /// Same pattern as ProgramStart_Standard_IsChecked: true selects LASTSETTINGS, and false is
        /// ignored.
        /// </summary>
        public bool ProgramStart_LastSetting_IsChecked
        {
            get
            {
                return programStartType == ProgramStartType.LASTSETTINGS;
            }
            set
            {
                if (value)
                {
                    programStartType = ProgramStartType.LASTSETTINGS;
                    firePropertyChanged("ProgramStart_Standard_IsChecked");
                    firePropertyChanged("ProgramStart_LastSetting_IsChecked");
                    firePropertyChanged("ProgramStart_UserDefined_IsChecked");
                }
            }
        }

        public string ProgramStart_UserDefined_Description => Resources.UserDefined;

        /// <summary>
        /// Same pattern as the other start options: true selects USER_DEFINED, and false is
        /// ignored.
        /// </summary>
        public bool ProgramStart_UserDefined_IsChecked
        {
            get
            {
                return programStartType == ProgramStartType.USER_DEFINED;
            }
            set
            {
                if (value)
                {
                    programStartType = ProgramStartType.USER_DEFINED;
                    firePropertyChanged("ProgramStart_Standard_IsChecked");
                    firePropertyChanged("ProgramStart_LastSetting_IsChecked");
                    firePropertyChanged("ProgramStart_UserDefined_IsChecked");
                }
            }
        }
    
        /// <summary>
        /// Padded with a space on each side of the resource text.
        /// </summary>
        public string ProgramStart_SafeActualSettings_Description => $" {Resources.SafeActualSettings} ";

        public string Calculation_Header => Resources.Calculation;

        /// <summary>
        /// The label is prefixed with a fixed "ETA:" tag and spacing ahead of the localized text.
        /// </summary>
        public string IsRegionCLimited1_0d_Description => "ETA:   " + Resources.RegionCLimitedTo10dForSOLRITOCompleteElements;

        public bool IsRegionCLimited1_0d
        {
            get { return isRegionCLimited1_0d; }
            set
            {
                // The warning is shown on every set, even when the value is unchanged; Yes is the
                // default button.
                var result = MessageBox.Show(Resources.NoteThisChangeWillAffectAllPositionsInProjectManagement, Resources.Warning, MessageBoxButton.YesNo, MessageBoxImage.Warning, MessageBoxResult.Yes);
                if (result == MessageBoxResult.Yes)
                {
                    isRegionCLimited1_0d = value;
                    // Während der Laufzeit angepasst, löscht der Cache die Berechnungsergebnisse
                    var calculationService = SOLRITO.Project.ApplicationServices.GetInstance().GetService<ICalculationService>();
                    // The calculation service may be absent; in that case only the field changes.
                    if (calculationService != null)
                    {
                        calculationService.Clear();
                    }
                }
                else
                {
                    // On No the field keeps its old value, and raising the notification makes the
                    // bound check box read it back and undo the user's click.
                    firePropertyChanged("IsRegionCLimited1_0d");
                }
            }
        }
        public string IfPrefabricatedSlabIsToSelectHDBAllowed_Description => Resources.AllowSOLRITOChoicesForPrefabricatedSlabs;

        /// <summary>
        /// Always collapsed, so the view hides this option whatever its value.
        /// </summary>
        public Visibility IfPrefabricatedSlabIsToSelectHDBAllowed_Visibility => Visibility.Collapsed;

        public bool IfPrefabricatedSlabIsToSelectHDBAllowed
        {
            get { return ifPrefabricatedSlabIsToSelectHDBAllowed; }
            set
            {
                // Unlike the other calculation options, this setter asks for no confirmation and
                // clears no cache.
                ifPrefabricatedSlabIsToSelectHDBAllowed = value;
                firePropertyChanged("IfPrefabricatedSlabIsToSelectHDBAllowed");
            }
        }


        public string IsCalculationMinimumBarlengthsAccordingBooklet600_Description => Resources.CalculationOfTheMinimumBarLengthsAccordingToBooklet600;

        public bool IsCalculationMinimumBarlengthsAccordingBooklet600
        {
            get { return isCalculationMinimumBarlengthsAccordingBooklet600; }
            set
            {
                // Same confirmation flow as IsRegionCLimited1_0d: on Yes the value is stored and
                // cached results are cleared, and on No the binding is refreshed to revert the
                // check box.
                var result = MessageBox.Show(Resources.NoteThisChangeWillAffectAllPositionsInProjectManagement, Resources.Warning, MessageBoxButton.YesNo, MessageBoxImage.Warning, MessageBoxResult.Yes);
                if (result == MessageBoxResult.Yes)
                {
                    isCalculationMinimumBarlengthsAccordingBooklet600 = value;
                    var calculationService = SOLRITO.Project.ApplicationServices.GetInstance().GetService<ICalculationService>();
                    if (calculationService != null)
                    {
                        calculationService.Clear();
                    }
                }
                else
                {
                    firePropertyChanged("IsCalculationMinimumBarlengthsAccordingBooklet600");
                }
            }
        }

        /// <summary>
        /// Builds a label such as "FDB II: text [unit]", with the unit symbol taken from the
        /// measurement service's main linear unit.
        /// </summary>
        public string MaxLatticeGirderLength_Description => $"FDB II: {Resources.MaxLatticegirderLength} [{((SellaVia.Measurement.MeasurementUnit)m_measurementService.MainLinearUnit).Symbol}]";

        /// <summary>
        /// Exposes the view of the CollectionViewSource built over the list of 200-step lengths.
        /// </summary>
        public ICollectionView MaxLatticeGirderLength_View => m_MaxLatticeGirderLengthView.View;

        public int MaxLatticeGirderLength_Value
        {
            get { return m_MaxLatticeGirderLength; }
            set
            {
                // The value comes from the combo box selection; a notification is raised only on a
                // real change.
                if (m_MaxLatticeGirderLength != value)
                {
                    m_MaxLatticeGirderLength = value;
                    firePropertyChanged("MaxLatticeGirderLength_Value");
                }
            }
        }

        public Visibility MaxLatticeGirderLength_Visibility
        {
            get
            {
                // Shown only when the service exists, is enabled and allows FDBII; any failing
                // check collapses the field.
                if (m_PlusService != null && m_PlusService.Enabled && m_PlusService.Allow_FDBII)
                {
                    return Visibility.Visible;
                }
                else
                {
                    return Visibility.Collapsed;
                }
            }
        }
        public ColorViewModel Colors => m_colors;
        /// <summary>
        /// Wired in the constructor to SafeActualSettingsCommandAction; the command parameter is
        /// not used.
        /// </summary>
        public ActionCommand SafeActualSettingsCommand { get; set; }

        /// <summary>
        /// Returns whatever the last command run captured, or an empty string before any capture.
        /// </summary>
        public string ActualModelXml => safeActualSettingsModel;

        private void SafeActualSettingsCommandAction(object parameter)
        {
            var viewController = SOLRITO.Project.ApplicationServices.GetInstance().GetService<IViewController>();
            // Without a view controller or a model, the previously captured XML stays unchanged.
            if (viewController != null && viewController.Model != null)
            {
                safeActualSettingsModel = (viewController.Model as SOLRITO.Project.HDBPosition).GetXML();
            }
        }

        /// <summary>
        /// Wraps the property name in PropertyChangedEventArgs and forwards it to the base class's
        /// firePropertyChangedEvent; every setter in this class goes through here.
        /// </summary>
        [System.Obsolete]
        protected void firePropertyChanged(string propertyName)
        {
            this.firePropertyChangedEvent(new PropertyChangedEventArgs(propertyName));
        }
    }
}
