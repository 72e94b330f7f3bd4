/*
 * Backs the panel that chooses how the load increase factor is obtained for a BS calculation
 * option. It also edits the eccentricity and the moments Mx and My of the static load. The four
 * bool option properties act as one radio group over the single LoadIncreaseCalculationOption enum
 * on the cached BSCalcOption: each getter compares the enum, and each setter writes it and raises
 * a change for the other three. Moment texts are read from and written to the static load,
 * converted through the current point moment unit. The option is fetched in the constructor and
 * again when the model is replaced, and some model changes detach this view model from its view
 * controller.
 */
using System;
using System.ComponentModel;
using System.Windows;

using SellaVia.Common;

using SOLRITO.Project;
using SOLRITO.ViewModel.Ressource;
using SOLRITO.Contracts;
using SellaVia.Measurement;
using SOLRITO.ViewModel.Validation.Attributes;

namespace SOLRITO.ViewModel
{
    public class BSLoadIncreaseCalculationOptionViewModel : ViewModelBase
    {
        #region Members

        /// <summary>
        /// Calc option taken from the static load of the current position. The four option
        /// properties read and write through it, so it is re-fetched on every "IModel"
        /// notification.
        /// </summary>
        private BSCalcOption m_calcoption;

        private Visibility m_approximate15Visibility;
        private Visibility m_approximate40Visibility;
        private Visibility m_equotationVisibility;
        #endregion

        public BSLoadIncreaseCalculationOptionViewModel()
            : base()
        {
            m_calcoption = this.Position.Loads.StaticLoad.CalcOptions.GetCalcOption<BSCalcOption>();
        }

        /// <summary>
        /// A new model re-fetches the option and detaches this view model when the new static load
        /// has no BSCalcOption. A design code change always detaches it. A change of the load
        /// increase input option calls detach. Every other property name falls to default and is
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

                case "BSCalcOption.LoadIncreaseInputOption":
                    this.detach();
                    break;

                default:
                    break;
            }
        }
        /// <summary>
        /// The unit service reports "PointmomentUnit", while the bound property here is named
        /// "PointMomentUnit" with a capital M, so the name is translated before raising. Every
        /// other unit change is ignored.
        /// </summary>
        protected override void OnMeasurementUnitChanged(string propertyName)
        {
            if (propertyName.Equals("PointmomentUnit"))
            {
                this.OnPropertyChanged("PointMomentUnit");
            }
        }

        #region Properties
        public string Header_Value
        {
            get { return LoadRessource.DetailInputOfLoadIncreaseFactor; }
        }

        public string PointMomentUnit
        {
            get { return String.Format("[{0}]", MeasurementService.PointmomentUnit.Symbol); }
        }

        public string InputLoadIncrease_Description
        {
            get { return LoadRessource.InputOfLoadIncreaseFactor; }
        }

        /// <summary>
        /// One of four mutually exclusive options. A false assignment does nothing, so the enum
        /// moves only when another option is set to true. Setting true writes the enum and
        /// announces the other three, so their bindings re-read and show false.
        /// </summary>
        public bool InputLoadIncrease_Value
        {
            get { return m_calcoption.LoadIncreaseCalculationOption == BSCalcOption.LoadIncreaseCalculationOptions.InputForLoadIncrease_p; }
            set
            {
                if (value == true)
                {
                    m_calcoption.LoadIncreaseCalculationOption = BSCalcOption.LoadIncreaseCalculationOptions.InputForLoadIncrease_p;
                    this.OnPropertyChanged("Approximate15_Value");
                    this.OnPropertyChanged("Approximate40_Value");
                    this.OnPropertyChanged("Equotation_Value");
                }
            }
        }

        public string Approximate15_Description
        {
            get { return LoadRessource.Approximate15; }
        }

        public bool Approximate15_Value
        {
            get { return m_calcoption.LoadIncreaseCalculationOption == BSCalcOption.LoadIncreaseCalculationOptions.Approximation_Load15Percent; }
            set
            {
                if (value == true)
                {
                    m_calcoption.LoadIncreaseCalculationOption = BSCalcOption.LoadIncreaseCalculationOptions.Approximation_Load15Percent;
                    this.OnPropertyChanged("InputLoadIncrease_Value");
                    this.OnPropertyChanged("Approximate40_Value");
                    this.OnPropertyChanged("Equotation_Value");
                }
            }
        }

        public Visibility Approximate15_Visibility
        {
            get { return m_approximate15Visibility; }
        }

        public string Approximate40_Description
        {
            get { return LoadRessource.Approximate40; }
        }

        public bool Approximate40_Value
        {
            get { return m_calcoption.LoadIncreaseCalculationOption == BSCalcOption.LoadIncreaseCalculationOptions.Approximation_Load40Percent; }
            set
            {
                if (value == true)
                {
                    m_calcoption.LoadIncreaseCalculationOption = BSCalcOption.LoadIncreaseCalculationOptions.Approximation_Load40Percent;
                    this.OnPropertyChanged("InputLoadIncrease_Value");
                    this.OnPropertyChanged("Approximate15_Value");
                    this.OnPropertyChanged("Equotation_Value");
                }
            }
        }

        public Visibility Approximate40_Visibility
        {
            get { return m_approximate40Visibility; }
        }

        public string Equotation_Description
        {
            get { return LoadRessource.Equotation; }
        }

        public bool Equotation_Value
        {
            get { return m_calcoption.LoadIncreaseCalculationOption == BSCalcOption.LoadIncreaseCalculationOptions.Equotation; }
            set
            {
                if (value == true)
                {
                    m_calcoption.LoadIncreaseCalculationOption = BSCalcOption.LoadIncreaseCalculationOptions.Equotation;
                    this.OnPropertyChanged("InputLoadIncrease_Value");
                    this.OnPropertyChanged("Approximate15_Value");
                    this.OnPropertyChanged("Approximate40_Value");
                }
            }
        }

        public Visibility Equotation_Visibility
        {
            get { return m_equotationVisibility; }
        }

        public string M_Description
        {
            get { return LoadRessource.Result; }
        }

        /// <summary>
        /// The wrapper for "StaticLoad.eOutOfCenter" carries a display range of -99999 to 99999
        /// through the attribute.
        /// </summary>
        [DisplayRangeAttribute(-99999, 99999) ]
        public IVarNameWrapper e
        {
            get { return VarNameService["StaticLoad.eOutOfCenter"]; }
        }
        public string M_Value
        {
            get
            {
                return 0.ToString();
            }

            set
            {
            }
        }

        public string Mtx_Description
        {
            get { return string.Empty; }
        }

        [DisplayRangeAttribute(-99999, 99999)]
        public IVarNameWrapper Mx
        {
            get { return VarNameService["StaticLoad.Mx"]; }
        }
        public string Mtx_Value
        {
            // Mx is read from the static load already converted to the current point moment unit,
            // then formatted by GiveRelevantDecimalPlaces.
            get { return this.GiveRelevantDecimalPlaces(this.Position.Loads.StaticLoad.get_Mx(MeasurementService.PointmomentUnit)); }
            set
            {
                double d;
                // Text that double.TryParse rejects, for example an empty string, is dropped and
                // the stored moment stays as it was. TryParse uses the current culture's number
                // format, and an accepted number is handed to set_Mx as a value in the current
                // point moment unit.
                if (double.TryParse(value, out d))
                {
                    this.Position.Loads.StaticLoad.set_Mx(MeasurementService.PointmomentUnit, d);
                }
            }
        }

        public string Mty_Description
        {
            get { return string.Empty; }
        }

        [DisplayRangeAttribute(-99999, 99999)]
        public IVarNameWrapper My
        {
            get { return VarNameService["StaticLoad.My"]; }
        }
        public string Mty_Value
        {
            // Same as Mtx_Value, but for My through get_M_Y and set_M_Y.
            get { return this.GiveRelevantDecimalPlaces(this.Position.Loads.StaticLoad.get_M_Y(MeasurementService.PointmomentUnit)); }
            set
            {
                double d;
                if (double.TryParse(value, out d))
                {
                    this.Position.Loads.StaticLoad.set_M_Y(MeasurementService.PointmomentUnit, d);
                }
            }
        }
        #endregion
    }
}
