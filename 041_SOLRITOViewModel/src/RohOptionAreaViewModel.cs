/*
 * Shows and edits the reinforcement area per metre in X and Y for a slab whose ratio source is an
 * area input, plus the resulting ratios. The area and ratio values read the current provider from
 * the position on each access and show "0" when it is another kind. Model notifications reach
 * ModelPropertyChanged, which maps model keys to the view properties to re-read; a change of input
 * option detaches this view model. Unit changes re-raise the unit label and both area values.
 */
using ASFrame.Formula;
using SellaVia.Common;
using SOLRITO.Contracts;
using SOLRITO.Project;
using SellaVia.Measurement;

namespace SOLRITO.ViewModel
{
    public class RohOptionAreaViewModel : ViewModelBase 
    {
        public RohOptionAreaViewModel()
        {
            setDesignCode();

            // The callback always reports a split, so X ratio focus keys are never remapped here.
            FocusProvider = new RohFocusProvider(getService<IFocusService>(), () => true);

            ReinforcementProposal = new ReinforcementProposal_RohOptionAreaViewModel();
        }

        private void AppMeasureUnit_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            fireMeasurementUnitChanged();
        }

        private void fireMeasurementUnitChanged()
        {
            OnPropertyChanged("SurfaceMeasureUnit");
            OnPropertyChanged("ax_Value");
            OnPropertyChanged("ay_Value");
        }

        private void firePropertyChangedAll()
        {
        }

        /// <summary>
        /// Reacts to any unit change the same way, since the area values are formatted in the
        /// current surface unit.
        /// </summary>
        protected override void OnMeasurementUnitChanged(string propertyName)
        {
            fireMeasurementUnitChanged();
        }

        public override void ModelPropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            switch (e.PropertyName)
            {
                case "IModel":
                case "Common.DesignCode":
                    fireMeasurementUnitChanged();
                    break;
                // Switching the input option leaves this view model, which serves only the area
                // input.
                case "Slab.ReinforcementInputOptionIndex": detach();  break;
                case "reinfArea.Roh": OnPropertyChanged(nameof(p_Value)); break;
                case "reinfArea.RohX": OnPropertyChanged(nameof(px_Value)); break;
                case "reinfArea.RohY": OnPropertyChanged(nameof(py_Value)); break;
                case "reinfArea.asX":
                    OnPropertyChanged("ax_Value");
                    break;
                case "reinfArea.asY":
                    OnPropertyChanged("ay_Value");
                    break;
            }
        }

        /// <summary>
        /// Raises notifications only; it stores nothing and is called once from the constructor.
        /// </summary>
        private void setDesignCode()
        {
            OnPropertyChanged(nameof(a_Description));
            OnPropertyChanged("a_Name");
            OnPropertyChanged("ax_Index");
            OnPropertyChanged(nameof(ax_Value));
            OnPropertyChanged("ay_Index");
            OnPropertyChanged(nameof(ay_Value));
        }

        /// <summary>
        /// E.g. a surface unit symbol "cm²" gives "[cm²/m]".
        /// </summary>
        public string SurfaceMeasureUnit => $"[{MeasurementService.AsSurfaceUnit.Symbol}/m]";

        public string a_Description => string.Empty;

        public IVarNameWrapper ax => VarNameService["reinfArea.asX"];

        public string ax_Value
        {
            get => Position.Geometry.Slab.RhoProvider is reinfArea reinfA
                    ? GiveRelevantDecimalPlaces(reinfA.get_asX(MeasurementService.AsSurfaceUnit))
                    : "0";
            set
            {
                // The model is written only when the provider has the area kind, the text parses
                // and the value differs; e.g. "abc" or the current value leaves the model
                // untouched and raises no model change.
                if (Position.Geometry.Slab.RhoProvider is reinfArea reinfA &&
                    double.TryParse(value, out var _ax) &&
                    reinfA.get_asX(MeasurementService.AsSurfaceUnit) != _ax)
                {
                    reinfA.set_asX(MeasurementService.AsSurfaceUnit, _ax);
                }
            }
        }
        public IVarNameWrapper ay => VarNameService["reinfArea.asY"];

        public string ay_Value
        {
            get => Position.Geometry.Slab.RhoProvider is reinfArea reinfA
                    ? GiveRelevantDecimalPlaces(reinfA.get_asY(MeasurementService.AsSurfaceUnit))
                    : "0";
            set
            {
                if (Position.Geometry.Slab.RhoProvider is reinfArea reinfA &&
                    double.TryParse(value, out var _ay) &&
                    reinfA.get_asY(MeasurementService.AsSurfaceUnit) != _ay)
                {
                    reinfA.set_asY(MeasurementService.AsSurfaceUnit, _ay);
                }
            }
        }
        public string p_Description => Ressource.MaterialRessource.ReinforcementRatio;
        public IVarNameWrapper Rho => VarNameService["rhoSimple.Rho"];
        /// <summary>
        /// Any provider implementing IRho serves here, not only the area kind; others show "0".
        /// </summary>
        public string p_Value => Position.Geometry.Slab.RhoProvider is IRho rho ? GiveRelevantDecimalPlaces(rho.GetRoh(), 3, 2) : "0";

        public string px_Value => Position.Geometry.Slab.RhoProvider is IRho rho ? GiveRelevantDecimalPlaces(rho.GetRohX(), 3, 2) : "0";

        public IVarNameWrapper RhoX => VarNameService["rhoSimple.RhoX"];

        public string py_Value => Position.Geometry.Slab.RhoProvider is IRho rho ? GiveRelevantDecimalPlaces(rho.GetRohY(), 3, 2) : "0";

        public IVarNameWrapper RhoY => VarNameService["rhoSimple.RhoY"];

        /// <summary>
        /// Created once in the constructor and kept for the view model's lifetime.
        /// </summary>
        public ReinforcementProposalViewModel ReinforcementProposal { get; }
    }
}
