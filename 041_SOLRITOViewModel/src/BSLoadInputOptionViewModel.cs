/*
 * Backs the load input panel of a BS calculation option. A radio pair chooses whether the load is
 * entered as percentages or as values, and text fields edit GPercent, QPercent, GValue and QValue
 * on the cached BSCalcOption. Numeric texts are parsed with double.TryParse and written straight
 * to the option, and getters format the stored numbers through GiveRelevantDecimalPlaces. The
 * option is fetched in the constructor and re-fetched when the model is replaced. The view model
 * detaches itself from the view controller if no option exists or the design code changes.
 */
using System;
using System.ComponentModel;
using System.Windows;

using SellaVia.Common;

using SOLRITO.Project;
using SOLRITO.ViewModel.Ressource;
using SOLRITO.Contracts;

namespace SOLRITO.ViewModel
{
    public class BSLoadInputOptionViewModel : ViewModelBase
    {
        #region Members

        private BSCalcOption m_calcoption;
        private Visibility m_headerVisibility;
        #endregion

        public BSLoadInputOptionViewModel()
        {
            m_calcoption = this.Position.Loads.StaticLoad.CalcOptions.GetCalcOption<BSCalcOption>();
        }

        /// <summary>
        /// A new model re-fetches the option and detaches when none exists, and a design code
        /// change always detaches. Other names, including edits to the option's own values, are
        /// ignored.
        /// </summary>
        public override void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            switch (e.PropertyName)
            {
                case "IModel":
                    m_calcoption = this.Position.Loads.StaticLoad.CalcOptions.GetCalcOption<BSCalcOption>();
                    if (m_calcoption == null)
                    {
                        this.ViewController.Detach(this);
                    }
                    break;

                case "Common.DesignCode":
                    this.ViewController.Detach(this);
                    break;
            }
        }

        #region Properties

        public string Header_Value
        {
            get { return LoadRessource.InputDetailsOfLoad; }
        }

        public Visibility Header_Visibility
        {
            get { return this.m_headerVisibility; }
        }

        public string PointloadMeasureUnit
        {
            get { return String.Format("[{0}]", MeasurementService.PointloadUnit.Symbol); }
        }

        /// <summary>
        /// Both choice labels are literal strings rather than LoadRessource entries, so they do not
        /// change with the resource set.
        /// </summary>
        public string AsPercent_Description
        {
            get { return "g% + p%"; }
        }

        public bool AsPercent_Value
        {
            get { return m_calcoption.LoadInputOption == BSCalcOption.LoadInputOptions.InputAsPercent; }
            set
            {
                // Only a true assignment switches the enum and announces AsValue_Value. False is
                // ignored, so the enum changes only when the other choice is selected.
                if (value == true)
                {
                    m_calcoption.LoadInputOption = BSCalcOption.LoadInputOptions.InputAsPercent;
                    this.OnPropertyChanged("AsValue_Value");
                }
            }
        }

        public string AsValue_Description
        {
            get { return "1,4 Gk + 1.6 Qk"; }
        }

        public bool AsValue_Value
        {
            get { return m_calcoption.LoadInputOption == BSCalcOption.LoadInputOptions.InputAsValue; }
            set
            {
                if (value == true)
                {
                    m_calcoption.LoadInputOption = BSCalcOption.LoadInputOptions.InputAsValue;
                    this.OnPropertyChanged("AsPercent_Value");
                }
            }
        }

        public IVarNameWrapper GPercent
        {
            get { return VarNameService["load_g"]; }
        }
        public string GPercent_Value
        {
            get { return this.GiveRelevantDecimalPlaces(m_calcoption.GPercent); }
            set
            {
                // Text that double.TryParse rejects leaves GPercent unchanged and raises nothing.
                // Parsing follows the current culture's number format.
                double d = 0;
                if (double.TryParse(value, out d))
                {
                    m_calcoption.GPercent = d;
                    // After a valid GPercent is stored, the QPercent_Value binding is told to
                    // re-read the option, and the QPercent setter does the same for GPercent.
                    // Either edit therefore refreshes both percentage fields.
                    this.OnPropertyChanged("QPercent_Value");
                }
            }
        }

        public IVarNameWrapper QPercent
        {
            get { return VarNameService["load_q"]; }
        }
        public string QPercent_Value
        {
            get { return this.GiveRelevantDecimalPlaces(m_calcoption.QPercent); }
            set
            {
                double d = 0;
                if (double.TryParse(value, out d))
                {
                    m_calcoption.QPercent = d;
                    this.OnPropertyChanged("GPercent_Value");
                }
            }
        }


        public string GValue_Description
        {
            get { return string.Empty; }
        }
        public IVarNameWrapper GValue
        {
            get { return VarNameService["load_gk"]; }
        }
        public string GValue_Value
        {
            get { return this.GiveRelevantDecimalPlaces(m_calcoption.GValue); }
            // Unlike the percentage fields, a stored GValue, and likewise a stored QValue, raises
            // no change notification for any property.
            set
            {
                double d = 0;
                if (double.TryParse(value, out d))
                {
                    m_calcoption.GValue= d;
                }
            }
        }



        public string QValue_Description
        {
            get { return string.Empty; }
        }
        public IVarNameWrapper QValue
        {
            get { return VarNameService["load_qk"]; }
        }
        public string QValue_Value
        {
            get { return this.GiveRelevantDecimalPlaces(m_calcoption.QValue); }
            set
            {
                double d = 0;
                if (double.TryParse(value, out d))
                {
                    m_calcoption.QValue = d;
                }
            }
        }
        #endregion
    }
}
