using System;
using System.ComponentModel;
using SOLRITO.Contracts;
using SOLRITO.ViewModel.Ressource;

namespace SOLRITO.ViewModel
{
    /// <summary>
    /// ViewModel für den Dialog "Optionen für die Nachweisführung nach DIN 1045-1"
    /// </summary>
    public class CalculationOptionsDIN1045_1ViewModel : ViewModelBase
    {
        // Allgemein

        /// <summary>
        /// Anfrage, die ausgewertet werden soll.
        /// </summary>
        IOptionsRequest optionsRequest;

        // Optionen

        /// <summary>
        /// Index der gewählten Option
        /// </summary>
        int IsCheckedIndex;

        /// <summary>
        /// Beschreibung für die Option "max_rohDIN"
        /// </summary>
        string increaseRoh_Description;
        /// <summary>
        /// Beschreibung für die Option "HDBShearrail"
        /// </summary>
        string hdbShearrail_Description;
        /// <summary>
        /// Beschreibung für die Option "ShearReinforcement"
        /// </summary>
        string shearReinforcement_Description;

        /// <summary>
        /// Gibt an, ob die Option "max_rohDIN" aktvierbar ist
        /// </summary>
        bool increaseRoh_IsEnabled = true;
        /// <summary>
        /// Gibt an, ob die Option "HDBShearrail" aktvierbar ist
        /// </summary>
        bool hdbShearrail_IsEnabled = true;
        /// <summary>
        /// Gibt an, ob die Option "ShearReinforcement" aktvierbar ist
        /// </summary>
        bool shearReinforcement_IsEnabled = true;
        
        /// <summary>
        /// Überschrift für die Optionsauswahl
        /// </summary>
        string m_optionHeader;

        /// <summary>
        /// Objekt für die Option "max_rohDIN"
        /// </summary>
        IRequestOption increaseRohRequestOption;
        /// <summary>
        /// Objekt für die Option "HDBShearrail"
        /// </summary>
        IRequestOption hdbShearrailRequestOption;
        /// <summary>
        /// Objekt für die Option "ShearReinforcement"
        /// </summary>
        IRequestOption shearReinforcementRequestOption;
        /// <summary>
        /// Objekt für die Option "Cancel"
        /// </summary>
        IRequestOption cancelOption;

        /// <summary>
        /// Initialisiert eine neue Instanz der <see cref="CalculationOptionsDIN1045_1ViewModel"/> class.
        /// </summary>
        /// <param name="optionsRequest">Anfrage, die ausgewertet werden soll.</param>
        /// <exception cref="NotSupportedException">Tritt auf, falls eine nicht unterstützte Option in der Anfrage angegeben ist.</exception>
        public CalculationOptionsDIN1045_1ViewModel(IOptionsRequest optionsRequest)
        {
            this.optionsRequest = optionsRequest;

            // Each option ID sets up one slot; an unknown ID aborts construction with
            // NotSupportedException.
            for (int i = 0; i < optionsRequest.Options.Count; i++)
            {
                switch (optionsRequest.Options[i].ID)
                {
                    case "max_rohDIN":
                    // Both reinforcement-ratio variants share slot 0 and only differ in the
                    // description text.
                    case "max_rohH525":
                        {
                            increaseRohRequestOption = optionsRequest.Options[i];

                            if (this.optionsRequest.Answer == optionsRequest.Options[i])
                                IsCheckedIndex = 0;

                            increaseRoh_IsEnabled = optionsRequest.Options[i].Enabled;

                            // The required ratio is read from "erf_roh" and inserted into the
                            // description, so that parameter must be present for these options.
                            var roh = optionsRequest.Options[i].Params["erf_roh"];
                            if (optionsRequest.Options[i].ID == "max_rohDIN")
                                increaseRoh_Description = string.Format(CalculationOptionsDIN1045Ressource.IncreaseReinforcingRatioRequiredP, roh);
                            else
                                increaseRoh_Description = string.Format(CalculationOptionsDIN1045Ressource.IncreaseReinforcingRatioFollowingBook525RequiredP, roh);
                        }
                        break;
                    case "HDBShearrail":
                        {
                            hdbShearrailRequestOption = optionsRequest.Options[i];

                            if (this.optionsRequest.Answer == optionsRequest.Options[i])
                                IsCheckedIndex = 1;

                            hdbShearrail_IsEnabled = optionsRequest.Options[i].Enabled;

                            hdbShearrail_Description = CalculationOptionsDIN1045Ressource.CalculationFollowingHDBApproval;
                        }
                        break;
                    case "ShearReinforcement":
                        {
                            shearReinforcementRequestOption = optionsRequest.Options[i];

                            if (this.optionsRequest.Answer == optionsRequest.Options[i])
                                IsCheckedIndex = 2;

                            shearReinforcement_IsEnabled = optionsRequest.Options[i].Enabled;

                            shearReinforcement_Description = CalculationOptionsDIN1045Ressource.CalculationOfShearInserts;
                        }
                        break;
                    case "Cancel":
                        cancelOption = optionsRequest.Options[i];
                        break;
                    default:
                        throw new NotSupportedException(string.Format("Request \"{0}\" is unknown.", optionsRequest.Options[i].ID));
                }
            }
            // The answer is reset to the cancel option so closing the dialog without SetRequest
            // counts as cancel; if no "Cancel" option was sent, this writes null.
            this.optionsRequest.Answer = cancelOption;
            m_optionHeader = CalculationOptionsDIN1045Ressource.OptionHeader;
        }

        /// <summary>
        /// Überschrift für das Fenstert
        /// </summary>
        public string WindowTitle
        {
            get
            {
                return CalculationOptionsDIN1045Ressource.ThusTheProofIsNotPossiblePleaseChooseAnOption;
            }
        }

        /// <summary>
        /// Gibt an, ob die Option "max_rohDIN" gewählt ist
        /// </summary>
        public bool IncreaseRoh_IsChecked
        {
            get
            {
                return IsCheckedIndex == 0;
            }
            set
            {
                if (value)
                {
                    IsCheckedIndex = 0;
                    // The raised name lacks the underscore of the property, so bindings to
                    // IncreaseRoh_IsChecked are not notified by it.
                    OnPropertyChanged("IncreaseRohIsChecked");
                }
            }
        }

        /// <summary>
        /// Gibt an, ob die Option "HDBShearrail" gewählt ist
        /// </summary>
        public bool HdbShearrail_IsChecked
        {
            get
            {
                return IsCheckedIndex == 1;
            }
            set
            {
                if (value)
                {
                    IsCheckedIndex = 1;
                    OnPropertyChanged("HdbShearrailIsChecked");
                }
            }
        }

        /// <summary>
        /// Gibt an, ob die Option "ShearReinforcement" gewählt ist
        /// </summary>
        public bool ShearReinforcement_IsChecked
        {
            get
            {
                return IsCheckedIndex == 2;
            }
            set
            {
                if (value)
                {
                    IsCheckedIndex = 2;
                    OnPropertyChanged("ShearReinforcementIsChecked");
                }
            }
        }

        /// <summary>
        /// Gibt an, ob die Option "max_rohDIN" aktivierbar ist
        /// </summary>
        /// <value>
        ///   <c>true</c> if [increase roh_ is enabled]; otherwise, <c>false</c>.
        /// </value>
        public bool IncreaseRoh_IsEnabled
        {
            get { return this.increaseRoh_IsEnabled; }
            set
            {
                if (this.increaseRoh_IsEnabled != value)
                {
                    this.increaseRoh_IsEnabled = value;
                    OnPropertyChanged("IncreaseRoh_IsEnabled");
                }
            }
        }

        /// <summary>
        /// Gibt an, ob die Option "HDBShearrail" aktivierbar ist
        /// </summary>
        /// <value>
        ///   <c>true</c> if [HDB shearrail_ is enabled]; otherwise, <c>false</c>.
        /// </value>
        public bool HdbShearrail_IsEnabled
        {
            get { return this.hdbShearrail_IsEnabled; }
            set
            {
                if (this.hdbShearrail_IsEnabled != value)
                {
                    this.hdbShearrail_IsEnabled = value;
                    OnPropertyChanged("HdbShearrail_IsEnabled");
                }
            }
        }

        /// <summary>
        /// Gibt an, ob die Option "ShearReinforcement" aktivierbar ist
        /// </summary>
        /// <value>
        ///   <c>true</c> if [shear reinforcement_ is enabled]; otherwise, <c>false</c>.
        /// </value>
        public bool ShearReinforcement_IsEnabled
        {
            get { return this.shearReinforcement_IsEnabled; }
            set
            {
                if (this.shearReinforcement_IsEnabled != value)
                {
                    this.shearReinforcement_IsEnabled = value;
                    OnPropertyChanged("ShearReinforcement_IsEnabled");
                }
            }
        }

        /// <summary>
        /// Beschreibung für die Option "max_rohDIN"
        /// </summary>
        /// <value>The increase roh_ description.</value>
        public string IncreaseRoh_Description
        {
            get { return this.increaseRoh_Description; }
            set { this.increaseRoh_Description = value; }
        }

        /// <summary>
        /// Beschreibung für die Option "HDBShearrail"
        /// </summary>
        /// <value>The HDB shearrail_ description.</value>
        public string HdbShearrail_Description
        {
            get { return this.hdbShearrail_Description; }
            set { this.hdbShearrail_Description = value; }
        }

        /// <summary>
        /// Beschreibung für die Option "ShearReinforcement"
        /// </summary>
        /// <value>The shear reinforcement_ description.</value>
        public string ShearReinforcement_Description
        {
            get { return this.shearReinforcement_Description; }
            set { this.shearReinforcement_Description = value; }
        }

        /// <summary>
        /// Überschrift für die Optionsauswahl
        /// </summary>
        /// <value>The option_ header.</value>
        public string Option_Header
        {
            get { return this.m_optionHeader; }
        }      

        /// <summary>
        /// Ruft die Überschrift für den Ok-Button ab.
        /// </summary>
        public string OkButton_Description
        {
            get
            {
                return CalculationOptionsDIN1045Ressource.Ok;
            }
        }

        /// <summary>
        /// Ruft die Überschrift für den Abbrechen-Button ab.
        /// </summary>
        public string CancelButton_Description
        {
            get
            {
                return CalculationOptionsDIN1045Ressource.Cancel;
            }
        }

        /// <summary>
        /// Setzt das aktuelle Optionsobjekt in die Anfrage.
        /// </summary>
        public void SetRequest()
        {
            // Index 0 is the field default, so slot 0 counts as chosen even when the request's
            // answer matched no option.
            switch (IsCheckedIndex)
            {
                case 0:
                    optionsRequest.Answer = increaseRohRequestOption;
                    break;
                case 1:
                    optionsRequest.Answer = hdbShearrailRequestOption;
                    break;
                case 2:
                    optionsRequest.Answer = shearReinforcementRequestOption;
                    break;
                default:
                    // Any index outside 0..2 falls back to cancel.
                    optionsRequest.Answer = cancelOption;
                    break;
            }
        }

        #region ViewModelBase Members

        /// <summary>
        /// Nothing is observed from the model; the state is fixed when the dialog is built.
        /// </summary>
        public override void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {

        }

        #endregion
    }
}
