/*
 * Keeps the info area's result document and tab selection in step with the workplace manager and
 * with the calculation, arrangement and validation services. The constructor subscribes to
 * whichever of these services are registered. Calculation and arrangement events clear or rebuild
 * one shared FlowDocument, workplace changes switch the selected tab, and validation messages set
 * a three-state success flag. Design code changes arriving through ModelPropertyChanged choose a
 * results object that matches the code and is handed the same FlowDocument. Until such a change
 * arrives, no results object exists, and a refresh only empties the document.
 */
using SOLRITO.ViewModel.InfoArea.SpecificResults;
using SOLRITO.ViewModel.Ressource;
using System;
using System.Linq;
using System.Windows.Documents;
using System.ComponentModel;
using SOLRITO.Contracts;
using SOLRITO.Project;
using SOLRITO.Contracts.EnumDictionary;
using SellaVia.Common;

namespace SOLRITO.ViewModel
{
    /// <summary>
    /// Does some interchange work between SOLRITO.Windows.MainWindow, SOLRITO.Windows.InfoArea and the services
    /// Detect the active design code and change the result controls accordingly
    /// </summary>
    public class InfoAreaViewModel : ViewModelBase, IValidationServiceMessageListener
    {
        #region private Fields
        /// <summary>
        /// Written by OnWorkPlaceChanged and by the view binding; the setter raises PropertyChanged
        /// only on a real change.
        /// </summary>
        private int tabControlSelectedIndex;
        /// <summary>
        /// Created once with the view model. It is passed to every results object that
        /// SetSpecificResults constructs and is emptied by ClearResults.
        /// </summary>
        private FlowDocument resultFlowDocument = new FlowDocument();
        private IWorkPlace workPlaceManager;
        private ICalculationService calculation;
        /// <summary>
        /// Null until SetSpecificResults runs; it is replaced only when the design code needs a
        /// different concrete results type.
        /// </summary>
        private ISpecificResults specificResults;
        private IArrangementService arrangementService;
        /// <summary>
        /// Starts at false rather than null, so NoError_Value reads false until the first
        /// validation message arrives.
        /// </summary>
        private bool? m_noError = false;
        #endregion private Fields

        /// <summary>
        /// Constructor
        /// </summary>
        public InfoAreaViewModel()
        {
            // ViewController comes from ViewModelBase; this subscription lets the selected tab
            // follow workplace switches.
            workPlaceManager = ViewController;
            workPlaceManager.WorkPlaceChanged += OnWorkPlaceChanged;

            // The as cast yields null if the service is missing or has another type; calculation
            // events then never reach this view model.
            calculation = SOLRITO.Project.ApplicationServices.GetInstance().GetService(typeof(ICalculationService)) as ICalculationService;
            if (calculation != null)
            {
                calculation.Cleared += OnCalculationCleared;
                calculation.Calculated += OnCalculated;
            }
            arrangementService = SOLRITO.Project.ApplicationServices.GetInstance().GetService(typeof(IArrangementService)) as IArrangementService;
            if (arrangementService != null)
            {
                arrangementService.PropertyChanged += OnArrangementChanged;
            }

            if (ValidationService != null)
            {
                // Registers this object as a message listener of the validation service, whose
                // interface OnMessageChanged implements.
                ValidationService.Attach(this);
            }
        }

        #region Properties
        /// <summary>
        /// Display string for TabItemHeader
        /// </summary>
        public string Input_Header
        {
            get { return GeneralRessource.Input; }
        }

        /// <summary>
        /// Display string for TabItemHeader
        /// </summary>
        public string Result_Header
        {
            get { return GeneralRessource.Results; }
        }

        /// <summary>
        /// selected tab of the info area
        /// </summary>
        public int TabControlSelectedIndex
        {
            get
            {
                return tabControlSelectedIndex;
            }
            set
            {
                if (tabControlSelectedIndex != value)
                {
                    tabControlSelectedIndex = value;
                    // The string must match the binding path exactly, or the view will not pick up
                    // the new index.
                    OnPropertyChanged("TabControlSelectedIndex");
                }
            }
        }

        /// <summary>
        /// Display success or error message colored in TabItemHeader
        /// </summary>
        public bool? NoError_Value
        {
            get
            {
                return m_noError;
            }
            private set
            {
                if (m_noError != value)
                {
                    // The nullable comparison also treats a change from or to null as a change, so
                    // the yellow warning state is announced too.
                    m_noError = value;
                    OnPropertyChanged("NoError_Value");
                }
            }
        }

        /// <summary>
        /// displayed document with results and messages in InfoArea
        /// </summary>
        public FlowDocument ResultFlowDocument
        {
            get { return resultFlowDocument; }
            set
            {
                // Replaces the field without raising PropertyChanged. ClearResults and any results
                // object created afterwards use the new document, while an existing results object
                // was constructed with the old one.
                resultFlowDocument = value;
            }
        }
        #endregion Properties

        #region public methods
        /// <summary>
        /// called when the validation messages have changed; updates the error state
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="args"></param>
        public void OnMessageChanged(object sender, EventArgs args)
        {
            // Three outcomes: IsSuccess false gives false; true with warnings gives null; true
            // without warnings gives true. In the warning case, two PropertyChanged notifications
            // fire in a row, first for true and then for null.
            NoError_Value = ValidationService.IsSuccess;
            if (NoError_Value.Value && ValidationService.HasWarnings)
            {
                NoError_Value = null; // nicht mehr fehlerfrei, aber Warnungen vorhanden => gelbe Flagge schwenken
            }
        }

        /// <summary>
        /// active design code will deliver objects implementing specific controls for the infoarea
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public override void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            switch (e.PropertyName)
            {
                // Both property names rebuild the results object, but they do not refresh the
                // document. Old content stays until the next calculation or language change.
                case "IModel":
                case "Common.DesignCode":
                    SetSpecificResults();
                    break;
                default: break;
            }
        }

        /// <summary>
        /// Aktualisierung erlaubt Anpassung der Sprache beim Wechsel
        /// </summary>
        public override void RefreshLanguage()
        {
            // Clears the document and lets the current results object write it again, so resource
            // texts are re-read in the new language.
            RefreshResults();
        }
        #endregion

        #region  private methods
        private void OnCalculationCleared(object sender, EventArgs e)
        {
            ClearResults();
        }

        private void OnCalculated(object sender, EventArgs e)
        {
            RefreshResults();
        }

        private void OnArrangementChanged(object sender, PropertyChangedEventArgs e)
        {
            // Only a DragDropStudRail change empties the results; every other arrangement property
            // leaves the document as it is.
            if (e.PropertyName == "DragDropStudRail")
            {
                ClearResults();
            }
        }

        private void OnWorkPlaceChanged(object sender, EventArgs e)
        {
            // "Calculated" must match exactly and selects index 1. Any workplace whose name
            // contains "Input" selects index 0, and all other workplaces leave the tab unchanged.
            if (workPlaceManager.WorkPlace == "Calculated")
            {
                TabControlSelectedIndex = 1;
            }
            else if (workPlaceManager.WorkPlace.Contains("Input"))
            {
                TabControlSelectedIndex = 0;
            }
        }

        private void SetSpecificResults()
        {
            // Design code strings are compared exactly and case-sensitively. Each listed branch
            // keeps the existing results object if its concrete type already matches, so the
            // document writer survives a switch between codes that share a type.
            switch (Position.Common.DesignCode)
            {
                case "HDB + DIN 1045-1":
                    // GetType compares the exact runtime type, so an instance of a derived results
                    // class does not count as a match and is replaced.
                    if (specificResults == null || specificResults.GetType() != typeof(HDBDIN_1045_1SpecificResults))
                    {
                        specificResults = new HDBDIN_1045_1SpecificResults(resultFlowDocument);
                    }
                    break;
                case "DIN 1045-1":
                    if (specificResults == null || specificResults.GetType() != typeof(DIN10451SpecificResults))
                    {
                        specificResults = new DIN10451SpecificResults(resultFlowDocument);
                    }
                    break;
                case "SIA 262":
                case "SIA 262 03":
                case "PL":
                case "BS":
                case "SIA 162":
                    if (specificResults == null || specificResults.GetType() != typeof(SIA262SpecificResults))
                    {
                        specificResults = new SIA262SpecificResults(resultFlowDocument);
                    }
                    break;
                case "SIA 262:2013":
                case "SIA 262:2013 03":
                    if (specificResults == null || specificResults.GetType() != typeof(SIA2622013SpecificResults))
                    {
                        specificResults = new SIA2622013SpecificResults(resultFlowDocument);
                    }
                    break;
                // "ÖNorm97", "HUN", "CZ", "ESP" and "BEL" all use plain SpecificResultsBase. For
                // example, switching from "HUN" to "ESP" keeps the same instance because the type
                // check already matches.
                case "ÖNorm97":
                case "HUN":
                    if (specificResults == null || specificResults.GetType() != typeof(SpecificResultsBase))
                    {
                        specificResults = new SpecificResultsBase(resultFlowDocument);
                    }
                    break;
                case "SWE":
                    if (specificResults == null || specificResults.GetType() != typeof(SWESpecificResults))
                    {
                        specificResults = new SWESpecificResults(resultFlowDocument);
                    }
                    break;
                case "CZ":
                case "ESP":
                case "BEL":
                    if (specificResults == null || specificResults.GetType() != typeof(SpecificResultsBase))
                    {
                        specificResults = new SpecificResultsBase(resultFlowDocument);
                    }
                    break;
                case "EC2FRA":
                case "EC2SWE":
                case "EC2ITA":
                case "EC2D":
                case "EC2A":
                    if (specificResults == null || specificResults.GetType() != typeof(EC2SpecificResults))
                    {
                        specificResults = new EC2SpecificResults(resultFlowDocument);
                    }
                    break;
                case "ETA":
                case "ETASWE":
                case "ETANOR":
                case "ETAD":
                case "ETAA":
                case "ETAFR":
                case "ETAIT":
                case "ETANL":
                case "ETAPL":
                case "ETAES":
                    if (specificResults == null || specificResults.GetType() != typeof(ETASpecificResults))
                    {
                        specificResults = new ETASpecificResults(resultFlowDocument);
                    }
                    break;
                default:
                    // Unlisted codes get a new SpecificResultsBase every time, even when one
                    // already exists, unlike the listed branches.
                    specificResults = new SpecificResultsBase(resultFlowDocument);
                    break;
            }
        }

        private void ClearResults()
        {
            // Removes every block, so the result panel is empty until a results object refreshes
            // it.
            resultFlowDocument.Blocks.Clear();
        }

        private void RefreshResults()
        {
            ClearResults();
            // specificResults is null until a design code notification has arrived; before that,
            // RefreshResults just leaves the document empty.
            if (specificResults != null)
            {
                specificResults.Refresh();
            }
        }
        #endregion private methods
    }
}
