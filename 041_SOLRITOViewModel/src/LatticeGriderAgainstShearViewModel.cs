/*
 * Drives the input panel for lattice girders against shear, where vRdsy is either calculated from
 * the girder inputs (ds, inclination, height, spacing b, fyk) or entered directly. Each _Value
 * string property converts between text and the model on Position, using millimetres for lengths
 * and the measurement service's material unit for fyk and vRdsy, and ignores text that does not
 * parse. The girder height is also offered as a list of 60 to 400 mm. Its items are filtered by
 * girder type and refreshed when the type changes. Notifications follow the naming scheme
 * stem_Description, _Name, _Index and _Value.
 */
namespace SOLRITO.ViewModel
{
    using SOLRITO.Contracts;
    using SOLRITO.ViewModel.Ressource;
    using SellaVia.Measurement;
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.ComponentModel;
    using System.Windows;
    using System.Windows.Data;

    public class LatticeGriderAgainstShearViewModel : ViewModelBase, IViewModel
    {
        #region private fields

        /// <summary>
        /// Holds one wrapper per ELatticeGriderType in enum order, so a position in this list
        /// equals LatticeGriderType_Index.
        /// </summary>
        private ObservableCollection<LatticeGriderTypeWrapper> latticeGriderTypeList = new ObservableCollection<LatticeGriderTypeWrapper>();

        private CollectionViewSource m_HeightViewSource = new CollectionViewSource();

        /// <summary>
        /// All lengths on this panel are shown and parsed in millimetres, whatever unit the
        /// measurement service uses.
        /// </summary>
        private SellaVia.Measurement.MeasurementUnit<SellaVia.Measurement.Linear> latticeGriderLinearUnit = Linear.mm;

        #endregion

        #region public constructors

        public LatticeGriderAgainstShearViewModel()
        {
            this.fillLatticeGriderTypeList();

            // Höhe

            List<int> vs = new List<int>();
            // Candidate heights are 60, 70, ... 400 mm, 35 values in all; the filter narrows them
            // per girder type.
            for (int height = 60; height <= 400; height += 10)
            {
                vs.Add(height);
            }

            this.m_HeightViewSource.Source = vs;
            this.m_HeightViewSource.View.Filter = HeightViewSourceFilter;

            // Each call raises the four derived names; for example, "ds" raises ds_Description,
            // ds_Name, ds_Index and ds_Value.
            this.firePropertyChanged("ds");
            this.firePropertyChanged("alpha");
            this.firePropertyChanged("spancing");
            this.firePropertyChanged("dsYieldPoint");
            this.firePropertyChanged("distance");
            this.firePropertyChanged("vrdsy");

        }

        #endregion

        #region methods

        /// <summary>
        /// Forwards any unit change as a refresh of both unit labels; the event argument itself is
        /// not used.
        /// </summary>
        private void AppMeasureUnit_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            this.fireMeasurementUnitChanged(e);
        }

        private void fireMeasurementUnitChanged(PropertyChangedEventArgs e)
        {
            this.OnPropertyChanged("LinearSlabMeasureUnit");
            this.OnPropertyChanged("MaterialDistributedLoadMeasureUnit");
        }

        public override void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            switch (e.PropertyName)
            {
                case "IModel":
                    this.OnUpdate();
                    break;
                case "LatticeGriderAgainstShear.LatticeGrider.Alfa":
                    this.OnPropertyChanged("alpha_Value");
                    break;
                case "LatticeGriderAgainstShear.LatticeGrider.LatticeGriderType":
                    // The allowed heights depend on the girder type, so the filter is re-run on
                    // the existing view.
                    this.m_HeightViewSource.View.Refresh();
                    break;
            }
        }
        
        /// <summary>
        /// Type F keeps all 35 heights, type M keeps 80 to 300 mm inclusive (23 values), and any
        /// other type hides every height.
        /// </summary>
        private bool HeightViewSourceFilter(object item)
        {
            switch (this.Position.LatticeBeam.LatticeGriderAgainstShear.LatticeGriderType)
            {
                case ELatticeGriderType.F:
                    return true;
                case ELatticeGriderType.M:
                    return (int)item >= 80 && (int)item <= 300;
                default:
                    return false;
            }
        }

        private void fillLatticeGriderTypeList()
        {
            this.latticeGriderTypeList.Clear();
            foreach (ELatticeGriderType t in Enum.GetValues(typeof(ELatticeGriderType)))
            {
                this.latticeGriderTypeList.Add(new LatticeGriderTypeWrapper(t));
            }
        }

        /// <summary>
        /// Raises the four suffixed names for one stem, matching the label, index and value naming
        /// the bindings use.
        /// </summary>
        private void firePropertyChanged(string propertyName)
        {
            this.OnPropertyChanged(propertyName + "_Description");
            this.OnPropertyChanged(propertyName + "_Name");
            this.OnPropertyChanged(propertyName + "_Index");
            this.OnPropertyChanged(propertyName + "_Value");
        }
        #endregion

        public ObservableCollection<LatticeGriderTypeWrapper> LatticeGriderType_List
        {
            get { return this.latticeGriderTypeList; }
        }

        public int LatticeGriderType_Index
        {
            // Counts through Enum.GetValues in the same order used to fill the list. For example,
            // a model on the second enum value gives 1, and -1 means no match.
            get
            {
                int i = -1;
                foreach (ELatticeGriderType tt in Enum.GetValues(typeof(ELatticeGriderType)))
                {
                    i += 1;
                    if (this.Position.LatticeBeam.LatticeGriderAgainstShear.LatticeGriderType == tt)
                        return i;
                }
                return -1;
            }
            set
            {
                // An index outside the enum range, including -1, matches no value and leaves the
                // model unchanged.
                int index = -1;
                foreach (ELatticeGriderType tt in Enum.GetValues(typeof(ELatticeGriderType)))
                {
					index += 1;
                    if (index == value)
                    {
                        this.Position.LatticeBeam.LatticeGriderAgainstShear.LatticeGriderType = tt; return;
                    }
                }
            }
        }

        public string LinearSlabMeasureUnit
        {
            get { return string.Format("[{0}]", this.latticeGriderLinearUnit.Symbol); }
        }

        public string MaterialDistributedLoadMeasureUnit
        {
            get { return string.Format("[{0}]", this.MeasurementService.MaterialDistributedloadUnit.Symbol); }
        }

        public string vrdsy_Header
        {
            get { return LatticeBeamRessource.LatticeGriderAgainstShear; }
        }


        public string LatticeGriderType_Description
        {
            get { return LatticeBeamRessource.LatticeGriderType; }
        }
        
        public Visibility LatticeGriderInput_Visibility
        {
            // Girder inputs show only in calculate mode; VRdsyInput_Visibility is the exact
            // inverse, so only one of the two groups is visible at a time.
            get { return this.Position.LatticeBeam.LatticeGriderAgainstShear.IsCalculated ? Visibility.Visible : Visibility.Collapsed; }
        }

        public string LatticeGirder_Header
        {
            get { return LatticeBeamRessource.LatticeGirder; }
        }

        #region Group Calculate Option

        public string Calculate_Description
        {
            get { return LatticeBeamRessource.Calculate; }
        }

        public string calculateOptionCalculate_Description
        {
            get { return LatticeBeamRessource.CalculateVrdSyS; }
        }

        public bool calculateOptionCalculate_Value
        {
            get { return this.Position.LatticeBeam.LatticeGriderAgainstShear.IsCalculated; }

            set
            {
                // Both radio properties share one model flag, so each setter raises both values
                // and both visibilities. The equality check turns the second call, from the radio
                // being unchecked, into a no-op instead of flipping the flag back.
                if (Position.LatticeBeam.LatticeGriderAgainstShear.IsCalculated != value)
                {
                    Position.LatticeBeam.LatticeGriderAgainstShear.IsCalculated = value;

                    OnPropertyChanged("calculateOptionInput_Value");
                    OnPropertyChanged("calculateOptionCalculate_Value");
                    OnPropertyChanged("LatticeGriderInput_Visibility");
                    OnPropertyChanged("VRdsyInput_Visibility");
                }
            }
        }

        public string calculateOptionInput_Description
        {
            get { return LatticeBeamRessource.DirectInputOfVrdSyS; }
        }

        public bool calculateOptionInput_Value
        {
            get { return !this.calculateOptionCalculate_Value; }

            set
            {
                // Inverse of the calculate option: checking input while IsCalculated is true
                // stores false, and unchecking input while IsCalculated is false stores true.
                // Other calls change nothing.
                if (Position.LatticeBeam.LatticeGriderAgainstShear.IsCalculated == value)
                {
                    Position.LatticeBeam.LatticeGriderAgainstShear.IsCalculated = !value;
                    OnPropertyChanged("calculateOptionCalculate_Value");
                    OnPropertyChanged("calculateOptionInput_Value");
                    OnPropertyChanged("LatticeGriderInput_Visibility");
                    OnPropertyChanged("VRdsyInput_Visibility");
                }
            }
        }

        #endregion

        #region ds

        public string ds_Description
        {
            get { return LatticeBeamRessource.DiagonalBar; }

        }
        public IVarNameWrapper Ds
        {
            get { return this.VarNameService["LatticeGriderAgainstShear.LatticeGrider.Ds"]; }
        }


        public string ds_Value
        {
            get { return GiveRelevantDecimalPlaces(this.Position.LatticeBeam.LatticeGriderAgainstShear.get_ds(this.latticeGriderLinearUnit)); }
            set
            {
                double d;
                if (double.TryParse(value, out d))
                {
                    // A value equal to the stored one is not written back, so committing the same
                    // text again leaves the model untouched.
                    if (this.Position.LatticeBeam.LatticeGriderAgainstShear.get_ds(this.latticeGriderLinearUnit) != d)
                        this.Position.LatticeBeam.LatticeGriderAgainstShear.set_ds(this.latticeGriderLinearUnit, d);
                }
            }
        }

        #endregion

        #region Group InputInclinationDiagonalBar

        public string AngleInput_Description
        {
            get { return "Eingabe der Neigung"; }
        }

        public bool AngleInput_IsChecked
        {
            get { return this.Position.LatticeBeam.LatticeGriderAgainstShear.InputInclinationDiagonalBar == EInputInclinationDiagonalBar.Angle; }
            set
            {
                // Only checking writes to the model; unchecking is ignored, because checking the
                // other radio sets the other mode anyway.
                if (value == true)
                    this.Position.LatticeBeam.LatticeGriderAgainstShear.InputInclinationDiagonalBar = EInputInclinationDiagonalBar.Angle;
            }
        }
        public string HeightInput_Description
        {
            get { return "Eingabe der Trägerhöhe"; }
        }

        public bool HeightInput_IsChecked
        {
            get { return this.Position.LatticeBeam.LatticeGriderAgainstShear.InputInclinationDiagonalBar == EInputInclinationDiagonalBar.Height; }
            set
            {
                if (value == true)
                    this.Position.LatticeBeam.LatticeGriderAgainstShear.InputInclinationDiagonalBar = EInputInclinationDiagonalBar.Height;

                // Unlike AngleInput_IsChecked, this setter also raises its own change, so the
                // radio re-reads the model even when an uncheck was ignored.
                this.OnPropertyChanged("HeightInput_IsChecked");
            }
        }

        public ICollectionView HeightViewSource_View
        {
            get { return this.m_HeightViewSource.View; }
        }

        public int HeightViewSource_SelectedItem
        {
            // Rounded to a whole millimetre so it can match one of the int items in the height
            // list; for example, 199.6 mm selects 200.
            get { return (int)Math.Round(this.Position.LatticeBeam.LatticeGriderAgainstShear.get_Height(this.latticeGriderLinearUnit)); }
            set { this.Position.LatticeBeam.LatticeGriderAgainstShear.set_Height(latticeGriderLinearUnit, value); }
        }

        #endregion

        #region alfa

        public string alpha_Description { get { return LatticeBeamRessource.Alfa; } }

        public IVarNameWrapper Alfa
        {
            get { return this.VarNameService["LatticeGriderAgainstShear.LatticeGrider.Alfa"]; }
        }

        public string alpha_Value
        {
            // Inclination is read and written in degrees through the model's unit indexer and
            // shown with at most two decimals; for example, 45.5 shows as "45.5" and 45 as "45".
            get { return this.Position.LatticeBeam.LatticeGriderAgainstShear[Degree.DEG].ToString("0.##"); }
            set
            {
                double d;
                if (double.TryParse(value, out d))
                {
                    if (this.Position.LatticeBeam.LatticeGriderAgainstShear[Degree.DEG] != d)
                        this.Position.LatticeBeam.LatticeGriderAgainstShear[Degree.DEG] = d;
                }
            }
        }

        public string DegreeUnit { get { return string.Format("[{0}]", Degree.DEG.Symbol); } }

        #endregion

        #region Height

        public string Height_Description { get { return LatticeBeamRessource.Heightofthegirder; } }

        public IVarNameWrapper Height
        {
            get { return this.VarNameService["LatticeGriderAgainstShear.LatticeGrider.Height"]; }
        }

        public string Height_Value
        {
            // Uses plain ToString here, so the height text is not passed through
            // GiveRelevantDecimalPlaces like the other values.
            get { return this.Position.LatticeBeam.LatticeGriderAgainstShear.get_Height(latticeGriderLinearUnit).ToString(); }
            set
            {
                double d;
                if (double.TryParse(value, out d))
                {
                    if (this.Position.LatticeBeam.LatticeGriderAgainstShear.get_Height(latticeGriderLinearUnit) != d)
                        this.Position.LatticeBeam.LatticeGriderAgainstShear.set_Height(latticeGriderLinearUnit, d);
                }
            }
        }

        #endregion

        #region b

        public string spancing_Description { get { return LatticeBeamRessource.Spancing; } }

        public IVarNameWrapper B
        {
            get { return this.VarNameService["LatticeGriderAgainstShear.LatticeGrider.B"]; }
        }

        public string spancing_Value
        {
            get { return GiveRelevantDecimalPlaces(this.Position.LatticeBeam.LatticeGriderAgainstShear.get_b(this.latticeGriderLinearUnit)); }
            set
            {
                double d;
                if (double.TryParse(value, out d))
                {
                    if (this.Position.LatticeBeam.LatticeGriderAgainstShear.get_b(this.latticeGriderLinearUnit) != d)
                        this.Position.LatticeBeam.LatticeGriderAgainstShear.set_b(this.latticeGriderLinearUnit, d);
                }
            }
        }

        #endregion

        #region dsYieldPoint

        public string dsYieldPoint_Description
        {
            get { return LatticeBeamRessource.YieldPoint; }
        }

        public IVarNameWrapper fyk
        {
            get { return this.VarNameService["LatticeGriderAgainstShear.LatticeGrider.fyk"]; }
        }

        public string dsYieldPoint_Value
        {
            // fyk is read and written in MeasurementService.MaterialDistributedloadUnit, the unit
            // whose symbol MaterialDistributedLoadMeasureUnit shows.
            get { return GiveRelevantDecimalPlaces(this.Position.LatticeBeam.LatticeGriderAgainstShear.get_fyk(this.MeasurementService.MaterialDistributedloadUnit)); }
            set
            {
                double d;
                if (double.TryParse(value, out d))
                {
                    if (this.Position.LatticeBeam.LatticeGriderAgainstShear.get_fyk(this.MeasurementService.MaterialDistributedloadUnit) != d)
                        this.Position.LatticeBeam.LatticeGriderAgainstShear.set_fyk(this.MeasurementService.MaterialDistributedloadUnit, d);
                }
            }
        }

        #endregion

        #region r

        public string distance_Description
        {
            get { return LatticeBeamRessource.DistanceOfTheGirders; }
        }

        public IVarNameWrapper r
        {
            get { return this.VarNameService["LatticeGriderAgainstShear.LatticeGrider.r"]; }
        }

        public string distance_Value
        {
            get { return GiveRelevantDecimalPlaces(this.Position.LatticeBeam.LatticeGriderAgainstShear.get_r(this.latticeGriderLinearUnit)); }
            set
            {
                double d;
                if (double.TryParse(value, out d))
                {
                    if (this.Position.LatticeBeam.LatticeGriderAgainstShear.get_r(this.latticeGriderLinearUnit) != d)
                        this.Position.LatticeBeam.LatticeGriderAgainstShear.set_r(this.latticeGriderLinearUnit, d);
                }
            }
        }

        /// <summary>
        /// Always collapsed, so the girder distance r has no visible input on this panel.
        /// </summary>
        public Visibility distance_Visibility
        {
            get { return Visibility.Collapsed; }
        }

        #endregion

        #region vrds

        /// <summary>
        /// Empty label, so this value has no caption of its own.
        /// </summary>
        public string vrdsy_Description
        {
            get { return string.Empty; }
        }

        public IVarNameWrapper vRdsy
        {
            get { return this.VarNameService["LatticeGriderAgainstShear.LatticeGrider.vRdsy"]; }
        }

        public string vrdsy_Value
        {
            // vRdsy uses the same material unit as fyk, and its input is visible only while
            // IsCalculated is false.
            get { return GiveRelevantDecimalPlaces(this.Position.LatticeBeam.LatticeGriderAgainstShear.get_vRdsy(this.MeasurementService.MaterialDistributedloadUnit)); }
            set
            {
                double d;
                if (double.TryParse(value, out d))
                {
                    if (this.Position.LatticeBeam.LatticeGriderAgainstShear.get_vRdsy(this.MeasurementService.MaterialDistributedloadUnit) != d)
                        this.Position.LatticeBeam.LatticeGriderAgainstShear.set_vRdsy(this.MeasurementService.MaterialDistributedloadUnit, d);
                }
            }
        }

        public Visibility VRdsyInput_Visibility
        {
            get { return this.Position.LatticeBeam.LatticeGriderAgainstShear.IsCalculated ? Visibility.Collapsed : Visibility.Visible; }
        }

        #endregion
    }
}
