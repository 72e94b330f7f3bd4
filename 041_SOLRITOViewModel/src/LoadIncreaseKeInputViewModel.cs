/*
 * Shows a view the inputs and intermediate results of a load-increase calculation. The static
 * load's moments and eccentricities are editable text, read from and written to
 * Position.Loads.StaticLoad in the currently selected moment or length unit. The computed x0, y0,
 * e_u,x, e_u,y, e_u and k_e are read-only text taken from the LoadIncrease object. Three handlers
 * turn change notifications into the property names the view binds to: one for model changes, one
 * for measurement-unit changes and one for LoadIncrease changes.
 */
using ASFrame.Formula;
using ASFrame.Windows.ViewModels;
using SOLRITO.Contracts;
using SOLRITO.Project;
using SellaVia.Common;
using SellaVia.Measurement;
using System;

namespace SOLRITO.ViewModel
{
    public class LoadIncreaseKeInputViewModel : ALoadIncreaseViewModel<SIA2622013CalcOption,ILoadIncreaseSIA2622013>
    {
        /// <summary>
        /// These start as kNm and mm, and every value getter and setter converts through them;
        /// OnMeasurementUnitChanged replaces them with the service's current units.
        /// </summary>
        protected MeasurementUnit<PointMoment> m_momentUnit = PointMoment.kNm;
        protected MeasurementUnit<Linear> m_linearUnit = Linear.mm;
        public LoadIncreaseKeInputViewModel()
        {
            Header = Ressource.LoadRessource.ReductionFactorCalculation;
        }

        public string MomentUnit => $"[{m_momentUnit.Symbol}]";
        public string LinearUnit => $"[{m_linearUnit.Symbol}]";
        #region MomentInfo
        public string MomentHeader => Ressource.LoadRessource.Influence;
        /// <summary>
        /// Reads and writes straight through to the static load, with no unit involved.
        /// </summary>
        public bool IsMoment { get => Position.Loads.StaticLoad.IsMoment; set => Position.Loads.StaticLoad.IsMoment = value; }

        /// <summary>
        /// Operands for results that have no static-load property are built once; Mx, My, EcolX,
        /// EcolY and Ke instead call CreateVarName on every read.
        /// </summary>
        readonly IOperand m_x0 = new VarnameOperand() { Name = "x", Index = "0" };
        readonly IOperand m_y0 = new VarnameOperand() { Name = "y", Index = "0" };
        readonly IOperand m_euX = new VarnameOperand() { Name = "e", Index = "u,x" };
        readonly IOperand m_euY = new VarnameOperand() { Name = "e", Index = "u,y" };
        readonly IOperand m_eu = new VarnameOperand() { Name = "e", Index = "u" };
        readonly IOperand m_ke = new VarnameOperand() { Name = "k", Index = "e" };
        
        public IOperand Mx => this.CreateVarName("StaticLoad.Mx");
        /// <summary>
        /// The setter drops text that double.TryParse rejects, so the stored moment keeps its old
        /// value: "abc" changes nothing, while "12.5" with kNm selected stores 12.5 kNm.
        /// </summary>
        public string Mx_Value { get => GiveRelevantDecimalPlaces(Position.Loads.StaticLoad.get_Mx(m_momentUnit)); set { if (double.TryParse(value, out double result)) Position.Loads.StaticLoad.set_Mx(m_momentUnit, result); } }
        public IOperand My => this.CreateVarName("StaticLoad.My");
        public string My_Value { get => GiveRelevantDecimalPlaces(Position.Loads.StaticLoad.get_M_Y(m_momentUnit)); set { if (double.TryParse(value, out double result)) Position.Loads.StaticLoad.set_M_Y(m_momentUnit, result); } }
        #endregion
        #region Eccentricity
        public string EcolHeader => Ressource.LoadRessource.EccentricityOfLoad;
        public IOperand EcolX => this.CreateVarName("StaticLoad.eOutOfCenter");
        public string EcolX_Value { get => GiveRelevantDecimalPlaces(Position.Loads.StaticLoad.get_eOutOfCenter(m_linearUnit)); set { if (double.TryParse(value, out double result)) Position.Loads.StaticLoad.set_eOutOfCenter(m_linearUnit, result); } }
        public IOperand EcolY => this.CreateVarName("StaticLoad.eOutOfCenterY");
        public string EcolY_Value { get => GiveRelevantDecimalPlaces(Position.Loads.StaticLoad.get_eOutOfCenterY(m_linearUnit)); set { if (double.TryParse(value, out double result)) Position.Loads.StaticLoad.set_eOutOfCenterY(m_linearUnit, result); } }
        #endregion
        #region X0 / Y0
        public string X0Y0Header => Ressource.LoadRessource.PositionMedianOfPerimeter;
        public IOperand X0 => m_x0;
        /// <summary>
        /// These results are formatted with the service's format for the length unit, not rounded
        /// by GiveRelevantDecimalPlaces like the editable inputs.
        /// </summary>
        public string X0_Value => LoadIncrease.get_x0(m_linearUnit).ToString(MeasurementService.Format(m_linearUnit));
        public IOperand Y0 => m_y0;
        public string Y0_Value => LoadIncrease.get_y0(m_linearUnit).ToString(MeasurementService.Format(m_linearUnit));
        #endregion
        #region Eccentricity
        public string EuHeader => Ressource.LoadRessource.CumulativeEccentricity;
        public IOperand EuX => m_euX;
        public string EuX_Value => LoadIncrease.get_e_ux(m_linearUnit).ToString(MeasurementService.Format(m_linearUnit));
        public IOperand EuY => m_euY;
        public string EuY_Value => LoadIncrease.get_e_uy(m_linearUnit).ToString(MeasurementService.Format(m_linearUnit));
        public IOperand Eu => m_eu;
        public string Eu_Value => LoadIncrease.get_e_u(m_linearUnit).ToString(MeasurementService.Format(m_linearUnit));
        #endregion
        #region Ke
        public IOperand Ke => this.CreateVarName("StaticLoad.LoadIncreasePercent");
        /// <summary>
        /// The format "0.0##" keeps one to three decimals and no unit: 1.2 gives "1.2", 1.25 gives
        /// "1.25", and 1.23456 gives "1.235".
        /// </summary>
        public string Ke_Value => ((ILoadIncreaseProvider)LoadIncrease).LoadIncrease.ToString("0.0##");
        #endregion

        public override void ModelPropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            switch (e.PropertyName)
            {
                // When the whole model is replaced, every value that reads the static load is
                // raised again so the view rereads it.
                case nameof(IModel): OnPropertyChanged("IsMoment"); OnPropertyChanged("Mx_Value"); OnPropertyChanged("My_Value"); OnPropertyChanged("EcolX_Value"); OnPropertyChanged("EcolY_Value"); break;
                case "StaticLoad.IsMoment": OnPropertyChanged("IsMoment"); break;
                case "StaticLoad.Mx": OnPropertyChanged("Mx_Value"); break;
                case "StaticLoad.My": OnPropertyChanged("My_Value"); break;
                case "StaticLoad.eOutOfCenter": OnPropertyChanged("EcolX_Value"); break;
                case "StaticLoad.eOutOfCenterY": OnPropertyChanged("EcolY_Value");break;
            }
        }
        protected override void OnMeasurementUnitChanged(string propertyName)
        {
            switch (propertyName)
            {
                // The field is swapped before the notifications so that the values raised here are
                // already converted to the new unit.
                case nameof(MeasurementService.PointmomentUnit): m_momentUnit = MeasurementService.PointmomentUnit; OnPropertyChanged("MomentUnit"); OnPropertyChanged("Mx_Value"); OnPropertyChanged("My_Value"); break;
                // Every text that reads m_linearUnit is raised, and Ke_Value is raised as well.
                case nameof(MeasurementService.MainLinearUnit): m_linearUnit = MeasurementService.MainLinearUnit; OnPropertyChanged("LinearUnit"); OnPropertyChanged("EcolX_Value"); OnPropertyChanged("EcolY_Value"); OnPropertyChanged("X0_Value"); OnPropertyChanged("Y0_Value"); OnPropertyChanged("EuX_Value"); OnPropertyChanged("EuY_Value"); OnPropertyChanged("Eu_Value"); OnPropertyChanged("Ke_Value"); break;
            }
        }

        public override void RefreshLanguage()
        {
            base.RefreshLanguage();
            // Header is set again after the base refresh so the title takes the resource text for
            // the new language.
            Header = Ressource.LoadRessource.ReductionFactorCalculation;
        }

        protected override void OnLoadIncreaseChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            switch (e.PropertyName)
            {
                case "x0": OnPropertyChanged("X0_Value"); break;
                case "y0": OnPropertyChanged("Y0_Value"); break;
                // The "eux" and "euy" notifications refresh the input eccentricity texts
                // EcolX_Value and EcolY_Value, while "e_ux", "e_uy" and "e_u" refresh the
                // cumulative results.
                case "eux": OnPropertyChanged("EcolX_Value"); break;
                case "euy": OnPropertyChanged("EcolY_Value"); break;
                case "e_ux": OnPropertyChanged("EuX_Value"); break;
                case "e_uy": OnPropertyChanged("EuY_Value"); break;
                case "e_u": OnPropertyChanged("Eu_Value"); break;
                case "LoadIncrease": OnPropertyChanged("Ke_Value"); break;
            }
        }
    }
}
