/*
 * Backs the choice between two ways of entering the load used for the load increase, VEff or Vt.
 * The choice is stored as LoadIncreaseInputOption on the cached BSCalcOption of the static load.
 * The two bool properties form a radio pair: each getter compares the enum, and each true
 * assignment writes it and raises a change for the other. The option is fetched in the constructor
 * and re-fetched when the model is replaced. A missing option or a design code change detaches the
 * view model from its view controller.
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
    public class BSLoadIncreaseInputOptionViewModel : ViewModelBase
    {
        #region Members

        /// <summary>
        /// Cached option that VEff_Value and Vt_Value read and write; it is replaced on every
        /// "IModel" notification.
        /// </summary>
        private BSCalcOption m_calcoption;
        
        private Visibility vEffVisibility;
        private Visibility vTVisibility;
        #endregion

        public BSLoadIncreaseInputOptionViewModel()
        {
            m_calcoption = this.Position.Loads.StaticLoad.CalcOptions.GetCalcOption<BSCalcOption>();
        }

        /// <summary>
        /// Only "IModel" and "Common.DesignCode" are handled. Any other property name, including a
        /// change of the option itself, passes through the switch with no effect.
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

        public string PointloadMeasureUnit
        {
            get { return String.Format("[{0}]", MeasurementService.PointloadUnit.Symbol); }
        }

        public string VEff_Description
        {
            get { return LoadRessource.PiercingLoad; }
        }

        public IVarNameWrapper VEff
        {
            get { return VarNameService["StaticLoad.VEff"]; }
        }

        public bool VEff_Value
        {
            get { return m_calcoption.LoadIncreaseInputOption == BSCalcOption.LoadIncreaseInputOptions.VEff; }
            set
            {
                // A false assignment is ignored, so clearing this choice never changes the enum;
                // only setting Vt_Value to true moves it away from VEff.
                if (value==true)
                {
                    m_calcoption.LoadIncreaseInputOption = BSCalcOption.LoadIncreaseInputOptions.VEff;
                    this.OnPropertyChanged("Vt_Value");
                }
            }
        }

        public Visibility VEff_Visibility
        {
            get { return vEffVisibility; }
        }

        public string Vt_Description
        {
            get { return LoadRessource.PiercingLoad; }
        }

        public IVarNameWrapper Vt
        {
            get { return VarNameService["StaticLoad.Vt"]; }
        }

        public bool Vt_Value
        {
            get { return m_calcoption.LoadIncreaseInputOption == BSCalcOption.LoadIncreaseInputOptions.Vt; }
            set
            {
                if (value == true)
                {
                    m_calcoption.LoadIncreaseInputOption = BSCalcOption.LoadIncreaseInputOptions.Vt;
                    this.OnPropertyChanged("VEff_Value");
                }
            }
        }

        public Visibility Vt_Visibility
        {
            get { return vTVisibility; }
        }


        #endregion
    }
}
