/*
 * Shows and edits bar spacing and bar diameter in X and Y for a slab whose ratio source is a
 * spacing-and-diameter input, plus the resulting ratios. Spacings are read and written in the main
 * linear unit, while diameters and the diameter choices use the slab linear unit. The constructor
 * subscribes to measurement-unit changes, resolves the design-code service and fills the choices
 * from the code's steel diameters; unit changes rebuild them. ModelPropertyChanged maps model keys
 * to the view properties to re-read and refreshes code, list and spacings on a design-code change.
 * When the input option changes, it unsubscribes and detaches.
 */
using System.Collections.ObjectModel;
using ASFrame.Formula;
using SellaVia.Common;
using IDesignCodeService = SOLRITO.Contracts.IDesignCodeService;
using SOLRITO.Contracts;
using SOLRITO.Project;
using SellaVia.Measurement;

namespace SOLRITO.ViewModel
{
    public class RohOptionDistanceAndDiameterViewModel : ViewModelBase
    {
        private IDesignCodeService designCodeService;
        /// <summary>
        /// Set by setDesignCode; becomes null when the service's code is not a DesignCode.
        /// </summary>
        private DesignCode designCode;
        /// <summary>
        /// Holds the X diameter text; each getter read with the right provider kind replaces it
        /// with the formatted model value, and the setter compares against it.
        /// </summary>
        private string _newBarDiameterX;
        private string _newBarDiameterY;
        /// <summary>
        /// Refilled in place by fillBarDiameterList so bound views keep the same instance.
        /// </summary>
        private ObservableCollection<ImageTextObjectProvider<Linear>> distanceDiameterList = new ObservableCollection<ImageTextObjectProvider<Linear>>();

        public RohOptionDistanceAndDiameterViewModel()
        {
            if (MeasurementService != null) MeasurementService.PropertyChanged += AppMeasureUnit_PropertyChanged;
            
            designCodeService = ApplicationServices.GetInstance().GetService(typeof(IDesignCodeService)) as IDesignCodeService;
            // Without the service the list is not filled and no design code is read.
            if (designCodeService != null)
            {
                setDesignCode();
                fillBarDiameterList();
            }

            // The callback always reports a split, so focus keys pass to the base unchanged.
            FocusProvider = new RohFocusProvider(getService<IFocusService>(), () => true);

            ReinforcementProposal = new ReinforcementProposal_RohOptionDistanceAndDiameterViewModel();
        }

        private void AppMeasureUnit_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            fireMeasurementUnitChanged(e);
        }

        /// <summary>
        /// The event arguments are unused; the label and the choices are refreshed for any unit
        /// change.
        /// </summary>
        private void fireMeasurementUnitChanged(System.ComponentModel.PropertyChangedEventArgs e)
        {
            OnPropertyChanged("LinearMeasureUnit");
            
            fillBarDiameterList();
        }

        private void firePropertyChangedAll()
        {
        }

        public override void ModelPropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            switch (e.PropertyName)
            {
                case "IModel":
                case "Common.DesignCode":
                    setDesignCode();
                    fillBarDiameterList();

                    // Also re-raises both spacing texts so they are re-read from the current
                    // provider.
                    OnPropertyChanged("distanceX_Value");
                    OnPropertyChanged("distanceY_Value");
                    break;
                case "Slab.ReinforcementInputOptionIndex":
                    // Unsubscribing first keeps later unit changes from rebuilding the list after
                    // this view model is detached.
                    MeasurementService.PropertyChanged -= AppMeasureUnit_PropertyChanged;
                    ViewController.Detach(this);
                    break;
                case "BarDistanceAndDiameter.Roh": OnPropertyChanged(nameof(p_Value)); break;
                case "BarDistanceAndDiameter.RohX": OnPropertyChanged(nameof(px_Value)); break;
                case "BarDistanceAndDiameter.RohY": OnPropertyChanged(nameof(py_Value)); break;
                case "BarDistanceAndDiameter.BarDistanceX":
                    OnPropertyChanged("distanceX_Value");
                    break;
                case "BarDistanceAndDiameter.BarDistanceY": 
                    OnPropertyChanged("distanceY_Value");
                    break;
                case "BarDistanceAndDiameter.DiameterX":
                    OnPropertyChanged("NewBarDiameterX");
                    break;
                case "BarDistanceAndDiameter.DiameterY":
                    OnPropertyChanged("NewBarDiameterY");
                    break;
            }
        }

        private void setDesignCode()
        {
            designCode = designCodeService.Code as DesignCode;
        }

        /// <summary>
        /// Does nothing unless the provider is BarDistanceAndDiameter. Current diameters are read
        /// in the slab length unit before the list is cleared and are written back afterwards.
        /// </summary>
        private void fillBarDiameterList()
        {
            if (Position.Geometry.Slab.RhoProvider is BarDistanceAndDiameter barDistance == false) { return; }

            double diameterX = barDistance.get_DiameterX(LinearSlabMeasureUnit);
            double diameterY = barDistance.get_DiameterY(LinearSlabMeasureUnit);

            distanceDiameterList.Clear();
            for(int i =0; i < designCode.STeelDiameter.Count; i++)
            {
                Linear _barDiameter = designCode.STeelDiameter[i];
                // Each entry shows the diameter in the slab unit's format with empty second text
                // and keeps the Linear as its object.
                distanceDiameterList.Add(new ImageTextObjectProvider<Linear>(_barDiameter.Value(LinearSlabMeasureUnit).ToString(MeasurementService.Format(LinearSlabMeasureUnit)),string.Empty, _barDiameter));
            }

            // The values are assigned as strings; the setter parses them in the same slab unit.
            NewBarDiameterX = diameterX.ToString();
            NewBarDiameterY = diameterY.ToString();
            OnPropertyChanged("distanceDiameterList");
        }

        /// <summary>
        /// E.g. a main unit symbol "cm" gives "[cm]"; this is the spacing unit, not the slab unit
        /// of the diameters.
        /// </summary>
        public string LinearMeasureUnit => $"[{MeasurementService.MainLinearUnit.Symbol}]";
        /// <summary>
        /// Unit for diameters and list entries; spacings use the main linear unit.
        /// </summary>
        MeasurementUnit<Linear> LinearSlabMeasureUnit => MeasurementService.SlabLinearUnit;

        public ObservableCollection<ImageTextObjectProvider<Linear>> distanceDiameter_List => distanceDiameterList;
        public string distance_Description => Ressource.MaterialRessource.Distance;

        public IVarNameWrapper BarDistanceX => VarNameService["BarDistanceAndDiameter.BarDistanceY"];

        public string distanceX_Value
        {
            // Formatted through GiveRelevantDecimalPlaces in the main linear unit; another
            // provider kind shows "0".
            get => Position.Geometry.Slab.RhoProvider is BarDistanceAndDiameter barDistance
                    ? GiveRelevantDecimalPlaces(barDistance.get_BarDistanceX(MeasurementService.MainLinearUnit))
                    : "0";
            set
            {
                // Writes only for this provider kind, parseable text and a changed value; with
                // centimetres as main unit, "15" sets a spacing of 15 cm.
                if (Position.Geometry.Slab.RhoProvider is BarDistanceAndDiameter barDistance &&
                    double.TryParse(value, out var _distance) &&
                    barDistance.get_BarDistanceX(MeasurementService.MainLinearUnit) != _distance)
                {
                    barDistance.set_BarDistanceX(MeasurementService.MainLinearUnit, _distance);
                }
            }
        }

        public IVarNameWrapper BarDistanceY => VarNameService["BarDistanceAndDiameter.BarDistanceX"];

        public string distanceY_Value
        {
            // Same fallback and unit as distanceX_Value.
            get => Position.Geometry.Slab.RhoProvider is BarDistanceAndDiameter barDistance 
                ? GiveRelevantDecimalPlaces(barDistance.get_BarDistanceY(MeasurementService.MainLinearUnit)) : "0";
            set
            {
                // Same rule as X, in the main linear unit.
                if (Position.Geometry.Slab.RhoProvider is BarDistanceAndDiameter barDistance &&
                    double.TryParse(value, out var _distance) &&
                    barDistance.get_BarDistanceY(MeasurementService.MainLinearUnit) != _distance)
                {
                    barDistance.set_BarDistanceY(MeasurementService.MainLinearUnit, _distance);
                }
            }
        }

        public string NewBarDiameterX
        {
            get
            {
                // Returns empty text for another provider kind, else the model diameter in the
                // slab unit.
                if (Position.Geometry.Slab.RhoProvider is BarDistanceAndDiameter barDistance == false) { return string.Empty; }

                _newBarDiameterX = barDistance.get_DiameterX(LinearSlabMeasureUnit).ToString(MeasurementService.Format(LinearSlabMeasureUnit));

                return _newBarDiameterX ?? (_newBarDiameterX = "");
            }
            set
            {
                // Text equal to the stored one returns early, leaving the model untouched.
                if (object.Equals(_newBarDiameterX, value)) return;
                _newBarDiameterX = value;
                // Unparseable text stays stored but never reaches the model; "12" sets a 12
                // diameter in the slab unit and re-raises this property.
                if(double.TryParse(_newBarDiameterX, out var dDiameter))
                {
                    (Position.Geometry.Slab.RhoProvider as BarDistanceAndDiameter).set_DiameterX(LinearSlabMeasureUnit, dDiameter);
                    OnPropertyChanged("NewBarDiameterX");
                }
            }
        }

        public string NewBarDiameterY
        {
            get
            {
                if (Position.Geometry.Slab.RhoProvider is BarDistanceAndDiameter barDistance == false) { return string.Empty; }

                _newBarDiameterY = barDistance.get_DiameterY(LinearSlabMeasureUnit).ToString(MeasurementService.Format(LinearSlabMeasureUnit));

                return _newBarDiameterY ?? (_newBarDiameterY = "");
            }
            set
            {
                // Mirrors the X setter: equal text returns early, unparseable text is only stored.
                if (object.Equals(_newBarDiameterY, value)) return;
                _newBarDiameterY = value;
                if (double.TryParse(_newBarDiameterY, out var dDiameter))
                {
                    (Position.Geometry.Slab.RhoProvider as BarDistanceAndDiameter).set_DiameterY(LinearSlabMeasureUnit, dDiameter);
                    OnPropertyChanged("NewBarDiameterY");
                }
            }
        }

        public string p_Description => Ressource.MaterialRessource.ReinforcementRatio;
        public IVarNameWrapper Rho => VarNameService["rhoSimple.Rho"];
        /// <summary>
        /// Any IRho provider serves the ratios; another kind shows "0".
        /// </summary>
        public string p_Value => Position.Geometry.Slab.RhoProvider is IRho rho ? GiveRelevantDecimalPlaces(rho.GetRoh(), 3, 2) : "0";

        public string px_Value => Position.Geometry.Slab.RhoProvider is IRho rho ? GiveRelevantDecimalPlaces(rho.GetRohX(), 3, 2) : "0";

        public IVarNameWrapper RhoX => VarNameService["rhoSimple.RhoX"];

        public string py_Value => Position.Geometry.Slab.RhoProvider is IRho rho ? GiveRelevantDecimalPlaces(rho.GetRohY(), 3, 2) : "0";

        public IVarNameWrapper RhoY => VarNameService["rhoSimple.RhoY"];

        /// <summary>
        /// Created once in the constructor with the spacing-and-diameter proposal.
        /// </summary>
        public ReinforcementProposalViewModel ReinforcementProposal { get; }
    }
}
