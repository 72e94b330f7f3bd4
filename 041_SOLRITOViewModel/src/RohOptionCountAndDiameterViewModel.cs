/*
 * Shows and edits the bar count per metre and the bar diameter in X and Y for a slab whose ratio
 * source is a count-and-diameter input, plus the resulting ratios. The constructor subscribes to
 * measurement-unit changes, resolves the design-code service and fills the diameter choices from
 * the code's steel diameters. A unit change rebuilds that list, since its entries are formatted in
 * the slab length unit. ModelPropertyChanged maps model keys to the view properties to re-read and
 * refreshes the code and list on a design-code change. When the input option changes, it
 * unsubscribes and detaches.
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
    public class RohOptionCountAndDiameterViewModel : ViewModelBase
    {
        private IDesignCodeService designCodeService;
        /// <summary>
        /// Set by setDesignCode; fillBarDiameterList reads its steel diameters.
        /// </summary>
        private DesignCode designCode;
        /// <summary>
        /// Text of the X diameter; each getter read with the right provider kind replaces it with
        /// the model value, and the setter compares against it to skip repeated input.
        /// </summary>
        private string _newBarDiameterX;
        private string _newBarDiameterY;
        /// <summary>
        /// Cleared and refilled in place, so a bound view keeps the same collection instance.
        /// </summary>
        private ObservableCollection<ImageTextObjectProvider<Linear>> countDiameterList = new ObservableCollection<ImageTextObjectProvider<Linear>>();

        public RohOptionCountAndDiameterViewModel()
        {
            // Unsubscribed again when the input option changes.
            if (MeasurementService != null) MeasurementService.PropertyChanged += AppMeasureUnit_PropertyChanged;

            // Without the service no design code is read and the diameter list stays empty.
            designCodeService = ApplicationServices.GetInstance().GetService(typeof(IDesignCodeService)) as IDesignCodeService;
            if (designCodeService != null)
            {
                setDesignCode();
                fillBarDiameterList();
            }

            // The callback always reports a split, so no focus key is remapped.
            FocusProvider = new RohFocusProvider(getService<IFocusService>(), () => true);

            ReinforcementProposal = new ReinforcementProposal_RohOptionCountAndDiameterViewModel();
        }

        private void AppMeasureUnit_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            fireMeasurementUnitChanged(e);
        }

        /// <summary>
        /// The event arguments are not used; any unit change rebuilds the list in the new slab
        /// unit.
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
                    break;
                // Unsubscribing before detaching stops later unit changes from rebuilding the list
                // of a view model that has left.
                case "Slab.ReinforcementInputOptionIndex":
                    MeasurementService.PropertyChanged -= AppMeasureUnit_PropertyChanged;
                    detach();
                    break;
                case "BarCountAndDiameter.Roh": OnPropertyChanged(nameof(p_Value)); break;
                case "BarCountAndDiameter.RohX": OnPropertyChanged(nameof(px_Value)); break;
                case "BarCountAndDiameter.RohY": OnPropertyChanged(nameof(py_Value)); break;
                case "BarCountAndDiameter.BarCountX":
                    OnPropertyChanged("countX_Value");
                    break;
                case "BarCountAndDiameter.BarcountY":
                    OnPropertyChanged("countY_Value");
                    break;
                case "BarCountAndDiameter.DiameterX":
                    OnPropertyChanged("NewBarDiameterX");
                    break;
                case "BarCountAndDiameter.DiameterY":
                    OnPropertyChanged("NewBarDiameterY");
                    break;
            }
        }

        /// <summary>
        /// designCode becomes null when the service's code is not a DesignCode.
        /// </summary>
        private void setDesignCode()
        {
            designCode = designCodeService.Code as DesignCode;
        }

        /// <summary>
        /// Does nothing unless the provider is BarCountAndDiameter. Diameters are read in the slab
        /// length unit before the list is cleared and written back after it is refilled.
        /// </summary>
        private void fillBarDiameterList()
        {
            if (Position.Geometry.Slab.RhoProvider is BarCountAndDiameter barCount == false) { return; }

            double diameterX = barCount.get_DiameterX(LinearSlabMeasureUnit);
            double diameterY = barCount.get_DiameterY(LinearSlabMeasureUnit);

            countDiameterList.Clear();
            for (int i = 0; i < designCode.STeelDiameter.Count; i++)
            {
                Linear _barDiameter = designCode.STeelDiameter[i];
                // Each entry shows the diameter as a number in the slab unit's format, with empty
                // second text, and carries the Linear itself as its object.
                countDiameterList.Add(new ImageTextObjectProvider<Linear>(_barDiameter.Value(LinearSlabMeasureUnit).ToString(MeasurementService.Format(LinearSlabMeasureUnit)),string.Empty, _barDiameter));
            }

            // Values are passed as text and parsed in the same slab unit by the setter.
            NewBarDiameterX = diameterX.ToString();
            NewBarDiameterY = diameterY.ToString();
            OnPropertyChanged("countDiameterList");
        }

        /// <summary>
        /// Fixed label for counts per metre; it does not depend on the unit, though unit changes
        /// re-raise it.
        /// </summary>
        public string LinearMeasureUnit => "/m";
        /// <summary>
        /// Unit for the diameters and the list entries; bar counts have no unit.
        /// </summary>
        MeasurementUnit<Linear> LinearSlabMeasureUnit => MeasurementService.SlabLinearUnit;

        public ObservableCollection<ImageTextObjectProvider<Linear>> countDiameter_List => countDiameterList;
        public string count_Description => Ressource.MaterialRessource.Count;

        public IVarNameWrapper BarCountX => VarNameService["BarCountAndDiameter.BarCountX"];

        public string countX_Value
        {
            get => Position.Geometry.Slab.RhoProvider is BarCountAndDiameter barCount
                    ? barCount.BarCountX.ToString()
                    : "0";
            set
            {
                // Counts must parse as integers: "8" sets 8, while "7.5" or an unchanged count
                // writes nothing.
                if (Position.Geometry.Slab.RhoProvider is BarCountAndDiameter barCount &&
                    int.TryParse(value, out var _count) &&
                    barCount.BarCountX != _count)
                {
                    barCount.BarCountX = _count;
                }
            }
        }

        public IVarNameWrapper BarCountY => VarNameService["BarCountAndDiameter.BarCountY"];

        public string countY_Value
        {
            get => Position.Geometry.Slab.RhoProvider is BarCountAndDiameter barCount
                ? barCount.BarcountY.ToString()  : "0";
            set
            {
                // Same rule as X: integer text only, and only when the count changes.
                if (Position.Geometry.Slab.RhoProvider is BarCountAndDiameter barCount &&
                    int.TryParse(value, out var _count) &&
                    barCount.BarcountY != _count)
                {
                    barCount.BarcountY = _count;
                }
            }
        }

        /// <summary>
        /// Reading yields the model diameter formatted in the slab unit, or empty text for another
        /// provider kind.
        /// </summary>
        public string NewBarDiameterX
        {
            get
            {
                if (Position.Geometry.Slab.RhoProvider is BarCountAndDiameter barCount == false) { return string.Empty; }

                _newBarDiameterX = barCount.get_DiameterX(LinearSlabMeasureUnit).ToString(MeasurementService.Format(LinearSlabMeasureUnit));

                return _newBarDiameterX ?? (_newBarDiameterX = "");
            }
            set
            {
                // Text equal to the stored one returns early without touching the model.
                if (object.Equals(_newBarDiameterX, value)) return;
                _newBarDiameterX = value;
                // Unparseable text is still stored but not sent to the model; "16" instead sets a
                // diameter of 16 in the slab unit and re-raises this property.
                if (double.TryParse(_newBarDiameterX, out var dDiameter))
                {
                    (Position.Geometry.Slab.RhoProvider as BarCountAndDiameter).set_DiameterX(LinearSlabMeasureUnit, dDiameter);
                    OnPropertyChanged("NewBarDiameterX");
                }
            }
        }

        public string NewBarDiameterY
        {
            get
            {
                if (Position.Geometry.Slab.RhoProvider is BarCountAndDiameter barCount == false) { return string.Empty; }

                _newBarDiameterY = barCount.get_DiameterY(LinearSlabMeasureUnit).ToString(MeasurementService.Format(LinearSlabMeasureUnit));

                return _newBarDiameterY ?? (_newBarDiameterY = "");
            }
            set
            {
                // Mirrors the X setter: equal text returns early, unparseable text is only stored.
                if (object.Equals(_newBarDiameterY, value)) return;
                _newBarDiameterY = value;
                if (double.TryParse(_newBarDiameterY, out var dDiameter))
                {
                    (Position.Geometry.Slab.RhoProvider as BarCountAndDiameter).set_DiameterY(LinearSlabMeasureUnit, dDiameter);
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
        /// Created once in the constructor with the count-and-diameter proposal.
        /// </summary>
        public ReinforcementProposalViewModel ReinforcementProposal { get; }
    }
}
