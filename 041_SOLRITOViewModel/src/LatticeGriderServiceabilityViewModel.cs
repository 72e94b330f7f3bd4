using SOLRITO.Contracts;
using SellaVia.Measurement;
using SOLRITO.ViewModel.Ressource;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows;
using System.Windows.Data;

namespace SOLRITO.ViewModel
{
    /// <summary>
    /// ViewModel for lattice girder servicebility.
    /// </summary>
    public class LatticeGriderServiceabilityViewModel : ViewModelBase, IViewModel
    {
        #region Members

        /// <summary>
        /// Field for lattice girder type list.
        /// </summary>
        private ObservableCollection<LatticeGriderTypeWrapper> latticeGriderTypeList = new ObservableCollection<LatticeGriderTypeWrapper>();

        /// <summary>
        /// The view source for height.
        /// </summary>
        private CollectionViewSource m_HeightViewSource = new CollectionViewSource();

        /// <summary>
          /// Private field with the linearUnit.
        /// </summary>
        private MeasurementUnit<Linear> latticeGriderLinearUnit = Linear.mm;

        #endregion

        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="LatticeGriderServiceabilityViewModel"/> class.
        /// </summary>
        public LatticeGriderServiceabilityViewModel()
        {
            // The type list is filled before the height view is built so bindings to
            // LatticeGriderType_List see a populated collection from the start.
            fillLatticeGriderTypeList();
            var m_Heights=new List<int>();
            // Heights run from 60 to 400 in steps of 10, giving 35 entries (60, 70, ..., 400); the
            // filter below narrows this per girder type.
            for (int i = 60; i <= 400; i+=10)
            {
                m_Heights.Add(i);
            }
            m_HeightViewSource.Source = m_Heights;

            // The filter must be attached after Source is set, because View only exists once the
            // source is assigned.
            m_HeightViewSource.View.Filter = HeightViewSourceFilter;

            // Each call raises the _Description, _Name, _Index and _Value variants, so the names
            // passed here are stems, not full property names.
            firePropertyChanged("ds");
            firePropertyChanged("alpha");
            firePropertyChanged("spancing");
            firePropertyChanged("dsYieldPoint");
            firePropertyChanged("distance");
            firePropertyChanged("vrdsy");
        }

        #endregion

        #region Events

        /// <summary>
        /// Called when [app measure unit_ property changed].
        /// </summary>
        /// <param name="sender">The sender of the propertychanged handler.</param>
        /// <param name="e">The arguments of the propertychanged event.</param>
        private void AppMeasureUnit_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            fireMeasurementUnitChanged(e);
        }

        #endregion

        #region ViewModelBase Members

        /// <summary>
        /// Fires the measurement unit changed and notify the gui.
        /// </summary>
        private void fireMeasurementUnitChanged(PropertyChangedEventArgs e)
        {
            OnPropertyChanged("LinearSlabMeasureUnit");
            OnPropertyChanged("MaterialDistributedLoadMeasureUnit");
        }

        /// <summary>
        /// Callback method: Is called if a property of model changed.
        /// </summary>
        /// <param name="sender">sender of this event</param>
        /// <param name="e">property changed args</param>
        public override void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // attention  id's overlaping with lattice girder against shear viewmodel
            switch (e.PropertyName)
            {
                // A whole-model change ("IModel") is handled by OnUpdate rather than by raising
                // individual properties.
                case "IModel":
                    OnUpdate();
                    break;

                // Only the angle needs an explicit refresh here; other value changes are not
                // routed through this switch.
                case "LatticeGriderServiceability.LatticeGrider.Alfa":
                        OnPropertyChanged("alpha_Value");
                    break;

                // The key names the against-shear view model, yet the filter reads the
                // serviceability girder type; the height list is re-filtered whenever that key
                // arrives.
                case "LatticeGriderAgainstShear.LatticeGrider.LatticeGriderType":
                    m_HeightViewSource.View.Refresh();
                    break;
            }
        }

        #endregion

      

        /// <summary>
        /// Privt mehtod for filter the height viewsource.
        /// </summary>
        /// <param name="item">item to filter</param>
        /// <returns>filterwitch wher shound be visiepile.</returns>
        private bool HeightViewSourceFilter(object item)
        {
            // Type1 shows every height from 60 to 400, Type3 only 80 to 300 inclusive, and any
            // other type shows none, leaving the height list empty.
            switch (Position.LatticeBeam.LatticeGriderServiceability.LatticeGriderType)
            {
                case ELatticeGriderType.Type1:
                    return true;
                case ELatticeGriderType.Type3:
                    // The cast to int is required because the view source holds boxed ints from
                    // the constructor list.
                    if ((int)item >= 80 && (int)item <= 300)
                        return true;
                    else
                        return false;
                default:
                    return false;
            }
        }


        /// <summary>
        /// Privat method to fill the list with griderwrapper.
        /// </summary>
        private void fillLatticeGriderTypeList()
        {
            // Clearing first keeps the list free of duplicates if this is called more than once.
            latticeGriderTypeList.Clear();
            latticeGriderTypeList.Add(new LatticeGriderTypeWrapper(ELatticeGriderType.Type1));

        }
       
        #region IViewModel Members

        /// <summary>
        /// Raises four notifications per stem so labels, names, indexes and values bound with the
        /// same prefix all refresh together.
        /// </summary>
        private void firePropertyChanged(string propertyName)
        {
            OnPropertyChanged(propertyName + "_Description");
            OnPropertyChanged(propertyName + "_Name");
            OnPropertyChanged(propertyName + "_Index");
            OnPropertyChanged(propertyName + "_Value");
        }
        #region Type

        /// <summary>
        /// List with all lattice girder typs
        /// </summary>
        public ObservableCollection<LatticeGriderTypeWrapper> LatticeGriderType_List
        {
            get
            {
                return latticeGriderTypeList;
            }
        }

        /// <summary>
        /// Idex of the reaction type.
        /// </summary>
        public int LatticeGriderType_Index
        {
            get
            {
                // The index is the position of the enum value in Enum.GetValues order, not its
                // numeric value; -1 means the current type matched no enum value.
                int index = -1;
                foreach (ELatticeGriderType item in System.Enum.GetValues(typeof(ELatticeGriderType)))
                {
                    index++;
                    if (Position.LatticeBeam.LatticeGriderServiceability.LatticeGriderType == item)
                        return index;
                }
                return -1;
            }
            set
            {
                // A value outside 0..count-1 matches nothing and leaves the girder type unchanged.
                int index = -1;
                foreach (ELatticeGriderType item in System.Enum.GetValues(typeof(ELatticeGriderType)))
                {
                    index++;
                    if (index == value)
                    {
                        Position.LatticeBeam.LatticeGriderServiceability.LatticeGriderType = item;
                        return;
                    }
                }
            }
        }

        #endregion

        #region MeasureUnit

        /// <summary>
        /// Gets the linear slab measure unit.
        /// </summary>
        /// <value>
        /// The linear slab measure unit.
        /// </value>
        public string LinearSlabMeasureUnit
        {
            // The unit is fixed to millimetres for this view, so the symbol is always wrapped in
            // brackets as "[mm]".
            get { return string.Format("[{0}]", latticeGriderLinearUnit.Symbol); }
        }

        /// <summary>
        /// Gets the material distributed load measure unit.
        /// </summary>
        /// <value>
        /// The material distributed load measure unit.
        /// </value>
        public string MaterialDistributedLoadMeasureUnit
        {
            // Stress values follow the application-wide unit from MeasurementService, unlike
            // lengths, which stay in millimetres.
            get { return string.Format("[{0}]", MeasurementService.MaterialDistributedloadUnit.Symbol); }
        }

        #endregion

        #region Griderinput

        /// <summary>
        /// get the header for the lattice girder input combo
        /// </summary>
        public string LatticeGriderType_Description
        {
            get
            {
                return LatticeBeamRessource.LatticeGriderType;
            }
        }

        /// <summary>
        /// get the visilibilty for the griderinput
        /// </summary>
        public Visibility LatticeGriderInput_Visibility
        {
            get
            {
                if (Position.LatticeBeam.LatticeGriderServiceability.IsCalculated)
                    return Visibility.Visible;
                else
                    return Visibility.Collapsed;
            }
        }

        #endregion

        #region vRdsy
        /// <summary>
        /// Gets the header for the vRdsy part of the view.
        /// </summary>
        /// <value>
        /// The vRdsy_ header.
        /// </value>
        public string vrdsy_Header
        {
            get
            {
                return LatticeBeamRessource.LatticeGriderForServiceability;
            }
        }

        /// <summary>
        /// Gets the header for the griger part of the view.
        /// </summary>
        /// <value>
        /// The lattice girder_ header.
        /// </value>
        public string LatticeGirder_Header
        {
            get
            {
                return LatticeBeamRessource.LatticeGirder;
            }
        }

        /// <summary>
        /// Gets the description for the calculate.
        /// </summary>
        /// <value>
        /// The calculate_ description.
        /// </value>
        public string Calculate_Description
        {
            get
            {
                return LatticeBeamRessource.Calculate;
            }
        }

        /// <summary>
        /// Gets the description for the calculate option "calculate value of vrdsy"
        /// </summary>
        /// <value>
        /// The calculate option_ description.
        /// </value>
        public string calculateOptionCalculate_Description
        {
            get
            {
                return LatticeBeamRessource.CalculateVrdSyS;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether [calculate option_ value].
        /// </summary>
        /// <value>
        ///   <c>true</c> if [calculate option_ value]; otherwise, <c>false</c>.
        /// </value>
        public bool calculateOptionCalculate_Value
        {
            get { return Position.LatticeBeam.LatticeGriderServiceability.IsCalculated; }
            set
            {
                // Setting the same value again changes nothing and raises no notifications.
                if(Position.LatticeBeam.LatticeGriderServiceability.IsCalculated != value)
                {
                    Position.LatticeBeam.LatticeGriderServiceability.IsCalculated = value;
                    // Both option flags and both visibilities depend on IsCalculated, so all four
                    // are raised together to keep the radio pair and panels consistent.
                    OnPropertyChanged("calculateOptionInput_Value");
                    OnPropertyChanged("calculateOptionCalculate_Value");
                    OnPropertyChanged("LatticeGriderInput_Visibility");
                    OnPropertyChanged("VRdsyInput_Visibility");
                }
            }
        }

        /// <summary>
        /// Gets the description for the calculate option "direct input of vrdsy
        /// </summary>
        /// <value>
        /// The calculate option_ description.
        /// </value>
        public string calculateOptionInput_Description
        {
            get
            {
                return LatticeBeamRessource.DirectInputOfVrdSyS;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether [calculate option_ value].
        /// </summary>
        /// <value>
        ///   <c>true</c> if [calculate option_ value]; otherwise, <c>false</c>.
        /// </value>
        public bool calculateOptionInput_Value
        {
            // The two options are mutually exclusive: this is always the inverse of
            // calculateOptionCalculate_Value.
            get { return ! calculateOptionCalculate_Value; }
            set
            {
                // Selecting direct input (value true) only acts while IsCalculated is still true,
                // then stores the inverse.
                if (Position.LatticeBeam.LatticeGriderServiceability.IsCalculated == value )
                {
                    Position.LatticeBeam.LatticeGriderServiceability.IsCalculated = !value;
                    OnPropertyChanged("calculateOptionCalculate_Value");
                    OnPropertyChanged("calculateOptionInput_Value");
                    OnPropertyChanged("LatticeGriderInput_Visibility");
                    OnPropertyChanged("VRdsyInput_Visibility");
                }
            }
        }

        /// <summary>
        /// Gets the description of the gridder bar.
        /// </summary>
        public string ds_Description
        {
            get
            {
                return LatticeBeamRessource.DiagonalBar;

            }
        }

        /// <summary>
        /// Gets the variabel name of the gridder bar.
        /// </summary>
        public IVarNameWrapper Ds
        {
            get
            {
                return VarNameService["LatticeGriderServiceability.LatticeGrider.Ds"];
            }
        }

        /// <summary>
        /// Gets the value of the gridder bar.
        /// </summary>
        public string ds_Value
        {
            get
            {
                return GiveRelevantDecimalPlaces(Position.LatticeBeam.LatticeGriderServiceability.get_ds(latticeGriderLinearUnit));
            }
            set
            {
                double result = 0.0;
                // Unparsable text is ignored and the stored value stays as it was.
                if (double.TryParse(value, out result))
                {
                    // Writing only on a real change avoids a model update and its change
                    // notifications when the same number is entered again.
                    if (Position.LatticeBeam.LatticeGriderServiceability.get_ds(latticeGriderLinearUnit) != result)
                        Position.LatticeBeam.LatticeGriderServiceability.set_ds(latticeGriderLinearUnit, result);
                }
            }
        }

        public string AngleInput_Description
        {
            get
            {
                return "Eingabe der Neigung";
            }
        }

        public bool AngleInput_IsChecked
        {
            get
            {
                return Position.LatticeBeam.LatticeGriderServiceability.InputInclinationDiagonalBar == EInputInclinationDiagonalBar.Angle;
            }
            set
            {
                // Unchecking is ignored; the radio group switches mode only through the option
                // that becomes checked.
                if (value)
                Position.LatticeBeam.LatticeGriderServiceability.InputInclinationDiagonalBar = EInputInclinationDiagonalBar.Angle;
            }
        }

        public string HeightInput_Description
        {
            get
            {
                return "Eingabe der Trägerhöhe";
            }
        }

        public bool HeightInput_IsChecked
        {
            get
            {
                return Position.LatticeBeam.LatticeGriderServiceability.InputInclinationDiagonalBar == EInputInclinationDiagonalBar.Height;
            }
            set
            {
                if (value)
                    Position.LatticeBeam.LatticeGriderServiceability.InputInclinationDiagonalBar = EInputInclinationDiagonalBar.Height;
                // Raised even when nothing changed so the radio button resets to the model state
                // after an ignored uncheck.
                OnPropertyChanged("HeightInput_IsChecked");
            }
        }

        public ICollectionView HeightViewSource_View
        {
            get
            {
                return m_HeightViewSource.View;
            }
        }

        public int HeightViewSource_SelectedItem
        {
            // Rounding to int is needed to match an entry of the integer height list; a stored
            // 123.6 mm selects 124, which the list does not contain.
            get { return (int)System.Math.Round( Position.LatticeBeam.LatticeGriderServiceability.get_Height(latticeGriderLinearUnit)); }
            set { Position.LatticeBeam.LatticeGriderServiceability.set_Height(latticeGriderLinearUnit, (double)value); }
        }

        /// <summary>
        /// Gets the description of the bending angle.
        /// </summary>
        public string alpha_Description
        {
            get
            {
                return LatticeBeamRessource.Alfa;
            }
        }

        /// <summary>
        /// Gets the variabel name of the bending angle .
        /// </summary>
        public IVarNameWrapper Alfa
        {
            get
            {
                return VarNameService["LatticeGriderServiceability.LatticeGrider.Alfa"];
            }
        }

        /// <summary>
        /// Gets the value of the bending angle .
        /// </summary>
        public string alpha_Value
        {
            get
            {
                // The angle is always shown in degrees with at most two decimals, for example
                // 45.678 becomes "45.68".
                return Position.LatticeBeam.LatticeGriderServiceability[Degree.DEG].ToString("0.##");
            }
            set
            {
                double result = 0.0;
                if (double.TryParse(value, out result))
                {
                    if (Position.LatticeBeam.LatticeGriderServiceability[Degree.DEG] != result)
                        Position.LatticeBeam.LatticeGriderServiceability[Degree.DEG] = result;
                }
            }
        }

        /// <summary>
        /// Gets the grad unit.
        /// </summary>
        public string DegreeUnit
        {
            get
            {
                return string.Format("[{0}]", Degree.DEG.Symbol);
            }
        }

        /// <summary>
        /// Gets the description of the height of the griger.
        /// </summary>
        public string Height_Description
        {
            get
            {
                return LatticeBeamRessource.Heightofthegirder;
            }
        }

        /// <summary>
        /// Gets the variabel name of the height of the griger.
        /// </summary>
        public IVarNameWrapper Height
        {
            get
            {
                return VarNameService["LatticeGriderServiceability.LatticeGrider.Height"];
            }
        }

        /// <summary>
        /// Gets the value of the height of the griger.
        /// </summary>
        public string Height_Value
        {
            get
            {
                return Position.LatticeBeam.LatticeGriderServiceability.get_Height(latticeGriderLinearUnit).ToString();
            }
            set
            {
                double result = 0.0;
                if (double.TryParse(value, out result))
                {
                    if (Position.LatticeBeam.LatticeGriderServiceability.get_Height(latticeGriderLinearUnit) != result)
                        Position.LatticeBeam.LatticeGriderServiceability.set_Height(latticeGriderLinearUnit , result);
                }
            }
        }

        /// <summary>
        /// Gets the description of the spancing.
        /// </summary>
        public string spancing_Description
        {
            get
            {
                return LatticeBeamRessource.Spancing;
            }
        }

        /// <summary>
        /// Gets the variablname of the spancing.
        /// </summary>
        public IVarNameWrapper B
        {
            get
            {
                return VarNameService["LatticeGriderServiceability.LatticeGrider.B"];
            }
        }

        /// <summary>
        /// Gets the value pf the spancing.
        /// </summary>
        public string spancing_Value
        {
            get
            {
                return GiveRelevantDecimalPlaces( Position.LatticeBeam.LatticeGriderServiceability.get_b(latticeGriderLinearUnit));
            }
            set
            {
                double result = 0.0;
                if (double.TryParse(value, out result))
                {
                    if (Position.LatticeBeam.LatticeGriderServiceability.get_b(latticeGriderLinearUnit) != result)
                        Position.LatticeBeam.LatticeGriderServiceability.set_b(latticeGriderLinearUnit, result);
                }
            }
        }

        /// <summary>
        /// Gets the description of the yield point.
        /// </summary>
        public string dsYieldPoint_Description
        {
            get
            {
                return LatticeBeamRessource.YieldPoint;
            }
        }

        /// <summary>
        /// Gets the variablname of the yield point.
        /// </summary>
        public IVarNameWrapper fyk
        {
            get
            {
                return VarNameService["LatticeGriderServiceability.LatticeGrider.fyk"];
            }
        }

        /// <summary>
        /// Gets the value of the yield point.
        /// </summary>
        public string dsYieldPoint_Value
        {
            get
            {
                return GiveRelevantDecimalPlaces(Position.LatticeBeam.LatticeGriderServiceability.get_fyk(MeasurementService.MaterialDistributedloadUnit));
            }
            set
            {
                double result = 0.0;
                if (double.TryParse(value, out result))
                {
                    if (Position.LatticeBeam.LatticeGriderServiceability.get_fyk(MeasurementService.MaterialDistributedloadUnit) != result)
                        Position.LatticeBeam.LatticeGriderServiceability.set_fyk(MeasurementService.MaterialDistributedloadUnit, result);
                }
            }
        }

        /// <summary>
        /// Gets the description of the distance.
        /// </summary>
        public string distance_Description
        {
            get
            {
                return LatticeBeamRessource.DistanceOfTheGirders;
            }
        }

        /// <summary>
        /// Gets the variablname of the distance.
        /// </summary>
        public IVarNameWrapper r
        {
            get
            {
                return VarNameService["LatticeGriderServiceability.LatticeGrider.r"];
            }
        }

        /// <summary>
        /// Gets the value of distance.
        /// </summary>
        public string distance_Value
        {
            get
            {
                return GiveRelevantDecimalPlaces( Position.LatticeBeam.LatticeGriderServiceability.get_r(latticeGriderLinearUnit));
            }
            set
            {
                double result = 0.0;
                if (double.TryParse(value, out result))
                {
                    if (Position.LatticeBeam.LatticeGriderServiceability.get_r(latticeGriderLinearUnit) != result)
                        Position.LatticeBeam.LatticeGriderServiceability.set_r(latticeGriderLinearUnit, result);
                }
            }
        }

        /// <summary>
        /// Gets the vvisiblity of the distance value.
        /// </summary>
        public Visibility distance_Visibility
        {
            get
            {
                return Visibility.Visible;
            }
        }

        /// <summary>
        /// Gets the description of the vrdSy.
        /// </summary>
        public string vrdsy_Description
        {
            get
            {
                return "";
            }
        }

        /// <summary>
        /// Gets the varibale name of the vrdsy.
        /// </summary>
        public IVarNameWrapper vRdsy
        {
            get
            {
                return VarNameService["LatticeGriderServiceability.LatticeGrider.vRdsy"];
            }
        }

        /// <summary>
        /// Gets the value of the vrdsy.
        /// </summary>
        public string vrdsy_Value
        {
            get
            {
                return GiveRelevantDecimalPlaces( Position.LatticeBeam.LatticeGriderServiceability.get_vRdsy(MeasurementService.MaterialDistributedloadUnit));
            }
            set
            {
                double result = 0.0;
                if (double.TryParse(value, out result))
                {
                    if (Position.LatticeBeam.LatticeGriderServiceability.get_vRdsy(MeasurementService.MaterialDistributedloadUnit) != result)
                        Position.LatticeBeam.LatticeGriderServiceability.set_vRdsy(MeasurementService.MaterialDistributedloadUnit,result);
                }
            }
        }

        /// <summary>
        /// Gets the visipility of the vrdsy input.
        /// </summary>
        public Visibility VRdsyInput_Visibility
        {
            get
            {
                // This is the inverse of LatticeGriderInput_Visibility: direct input is shown only
                // when the value is not calculated.
                if (Position.LatticeBeam.LatticeGriderServiceability.IsCalculated)
                        return Visibility.Collapsed;
                    else
                        return Visibility.Visible;
            }
        }
        #endregion
        #endregion
    }
}
