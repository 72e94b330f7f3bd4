/*
 * Keeps an earthquake view model in step with the project position. Position changes arrive
 * through ModelPropertyChanged, keyed by path names. A design-code or product change rebuilds
 * Model as EarthquakeViewModel, the ETAD subclass or null, and the Check methods then push
 * visibility flags and values into it. The controller also subscribes to the Model's
 * PropertyChanged, so user edits to the checkbox or the punching shear force are written back into
 * the position and can trigger further checks. Punching shear force and soil pressure both read
 * IsConstructiveReinforcement, so that flag is settled first.
 */
using System;
using System.ComponentModel;
using SOLRITO.Project;
using SOLRITO.Contracts;
using EnumDictionary = SOLRITO.Contracts.EnumDictionary;
using System.Windows;
using Pririra.Contracts;

namespace SOLRITO.ViewModel
{
    public class EarthquakeViewModelController : ViewModelBase
    {
        #region Members
        /// <summary>
        /// The current view model, or null when the design code has no earthquake input. Its events
        /// are subscribed only while it is held here.
        /// </summary>
        private EarthquakeViewModel m_model;
        #endregion

        #region Constructors
        public EarthquakeViewModelController()
            : base()
        {
        }
        #endregion

        #region Properties
        public EarthquakeViewModel Model
        {
            get
            {
                return m_model;
            }

            // Moves the event subscription from the old model to the new one. It then runs the
            // full set of checks, so a newly created model has the right flags before the view is
            // told that Model changed.
            set
            {
                if (m_model != value)
                {
                    if (m_model != null)
                    {
                        m_model.PropertyChanged -= new PropertyChangedEventHandler(OnModelChanged);
                    }

                    m_model = value;

                    if (m_model != null)
                    {
                        m_model.PropertyChanged += new PropertyChangedEventHandler(OnModelChanged);
                    }

                    OnModelChanged();

                    OnPropertyChanged("Model");
                }
            }
        }
        #endregion

        /// <summary>
        /// Only these position paths matter here; every other name is ignored. A design-code change
        /// rebuilds the model and reruns every check. A product change only affects visibilities.
        /// Slab type and the soil-pressure flags also need CheckSigma0.
        /// </summary>
        public override void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            switch (e.PropertyName)
            {
                case "IModel":
                case "Common.DesignCode":
                    {
                        CheckForValidModel();
                        OnModelChanged();
                        break;
                    }
                case "Common.Product":
                    {
                        CheckForValidModel();
                        CheckModelVisibilities();
                        break;
                    }
                case "Arrangement.Art":
                    {
                        CheckConstructiveReinforcement();
                        break;
                    }
                case "Slab.SlabType":
                case "StaticLoad.IsSigma0Auto":
                case "StaticLoad.IsLoadDin4149":
                    {
                        CheckConstructiveReinforcement();
                        CheckSigma0();
                        break;
                    }
            }
        }

        /// <summary>
        /// Only a change of the point-load unit affects this section, because the punching shear
        /// force is shown in that unit.
        /// </summary>
        protected override void OnMeasurementUnitChanged(string propertyName)
        {
            if (string.Equals(propertyName, "PointloadUnit"))
            {
                CheckPunchingShearforce();
            }
        }

        /// <summary>
        /// Creates a new view model on every call, even when the design code is the same, so the
        /// Model setter sees a new instance unless both old and new are null. Any design code other
        /// than the two listed gives no earthquake input. The unit is set right after creation
        /// because neither constructor sets it.
        /// </summary>
        private void CheckForValidModel()
        {
            switch (Position.Common.DesignCode)
            {
                case "HDB + DIN 1045-1":
                    {
                        Model = new EarthquakeViewModel();
                        break;
                    }
                case "ETAD":
                    {
                        Model = new EarthquakeViewModelETAD(Position);
                        break;
                    }
                default:
                    {
                        Model = null;
                        break;
                    }
            }

            if (Model != null)
            {
                Model.PunchingShearforceUnit = MeasurementService.PointloadUnit;
            }
        }

        /// <summary>
        /// For HDB + DIN 1045-1, the checkbox shows only for the Doppelkopf product and the
        /// punching force is never shown. For ETAD, the checkbox is hidden for Durchstanzkelche
        /// arrangements and the punching force follows IsLoadDin4149.
        /// </summary>
        private void CheckModelVisibilities()
        {
            if (Model != null)
            {
                switch (Position.Common.DesignCode)
                {
                    case "HDB + DIN 1045-1":
                        {
                            Model.IsConstructiveReinforcementVisible = Position.Common.Product == EProduct.Doppelkopf;
                            Model.IsPunchingShearforceVisible = false;
                            break;
                        }
                    case "ETAD":
                        {
                            Model.IsConstructiveReinforcementVisible = !Position.Arrangement.Art.Equals(EnumDictionary.HDBArt.Durchstanzkelche);
                            Model.IsPunchingShearforceVisible = Position.Loads.StaticLoad.IsLoadDin4149;
                            break;
                        }
                    default:
                        {
                            // CheckForValidModel leaves Model null for every other design code, so
                            // this branch is reached only if Model was assigned some other way.
                            throw new InvalidOperationException("Model should be null");
                        }
                }
            }
        }

        private void CheckConstructiveReinforcement()
        {
            if (Model != null)
            {
                switch (Position.Common.DesignCode)
                {
                    case "HDB + DIN 1045-1":
                        {
                            Model.IsConstructiveReinforcementVisible = Position.Common.Product == EProduct.Doppelkopf && !Position.Arrangement.Art.Equals(EnumDictionary.HDBArt.Durchstanzkelche);
                            break;
                        }
                    case "ETAD":
                        {
                            Model.IsConstructiveReinforcementVisible = !Position.Arrangement.Art.Equals(EnumDictionary.HDBArt.Durchstanzkelche);
                            break;
                        }
                    default:
                        {
                            Model.IsConstructiveReinforcementVisible = false;
                            break;
                        }
                }

                // A visible checkbox mirrors the position's IsLoadDin4149. When that changes its
                // value, the handler below writes it back to the position and then reruns the
                // punching and soil-pressure checks.
                if (Model.IsConstructiveReinforcementVisible)
                {
                    Model.IsConstructiveReinforcement = Position.Loads.StaticLoad.IsLoadDin4149;
                }

                // A hidden checkbox is cleared only for Durchstanzkelche arrangements. For
                // example, HDB + DIN 1045-1 with a product other than Doppelkopf hides the
                // checkbox but keeps its value.
                if (!Model.IsConstructiveReinforcementVisible)
                {
                    if (Position.Arrangement.Art.Equals(EnumDictionary.HDBArt.Durchstanzkelche))
                    {
                        Model.IsConstructiveReinforcement = false;
                    }
                }
            }
        }

        /// <summary>
        /// For ETAD the punching force is shown exactly when the checkbox is ticked. HDB + DIN
        /// 1045-1 never shows it and clears the variable name.
        /// </summary>
        private void CheckPunchingShearforce()
        {
            if (Model != null)
            {
                switch (Position.Common.DesignCode)
                {
                    case "HDB + DIN 1045-1":
                        {
                            Model.IsPunchingShearforceVisible = false;
                            Model.PunchingShearforceVarname = null;
                            break;
                        }
                    case "ETAD":
                        {
                            Model.IsPunchingShearforceVisible = Model.IsConstructiveReinforcement;
                            Model.PunchingShearforceVarname = VarNameService["StaticLoad.PunchingShearforceEarthquake"];
                            break;
                        }
                    default:
                        {
                            throw new InvalidOperationException("Model should be null");
                        }
                }
                // The unit is refreshed before formatting, so the text is the stored value
                // converted into the current point-load unit and trimmed to the relevant decimal
                // places.
                if (Model.IsPunchingShearforceVisible)
                {
                    Model.PunchingShearforceUnit = MeasurementService.PointloadUnit;
                    Model.PunchingShearforce = this.GiveRelevantDecimalPlaces(Position.Loads.StaticLoad.PunchingShearforceEarthquake.get_Value(Model.PunchingShearforceUnit));
                }
            }
        }

        /// <summary>
        /// Only the ETAD model has soil-pressure inputs, so for the plain model this does nothing.
        /// </summary>
        private void CheckSigma0()
        {
            if (Model is EarthquakeViewModelETAD)
            {
                // Hidden is only a starting value; every path below replaces it with Visible or
                // Collapsed.
                Visibility localVisibility = Visibility.Hidden;
                if (Model.IsConstructiveReinforcement)
                {
                    // The soil pressure is shown only for ground slabs and single foundations
                    // with the earthquake option turned on.
                    if (Position.Geometry.Slab.SlabType == EnumDictionary.SlabTyp.BottomPlate || Position.Geometry.Slab.SlabType == EnumDictionary.SlabTyp.SingleFoundation)
                    {
                        localVisibility = Visibility.Visible;
                    }
                    else
                    {
                        localVisibility = Visibility.Collapsed;
                    }
                }
                else
                {
                    localVisibility = Visibility.Collapsed;
                }
                (Model as EarthquakeViewModelETAD).Sigma0_Visibility = localVisibility;
                (Model as EarthquakeViewModelETAD).OnPropertyChanged("Sigma0_Visibility");
                // The enabled state is only updated while the field is visible.
                // IsSigma0Input_Enabled is an auto property that raises nothing by itself, so it
                // is announced explicitly after it is set.
                if (localVisibility == Visibility.Visible)
                {
                    // For a single foundation the value can be edited only when it is not worked
                    // out automatically; for a ground slab it can always be edited.
                    if (Position.Geometry.Slab.SlabType == EnumDictionary.SlabTyp.SingleFoundation)
                    {
                        (Model as EarthquakeViewModelETAD).IsSigma0Input_Enabled = !Position.Loads.StaticLoad.IsSigma0Auto;
                    }
                    // Together with the single-foundation branch above, this covers both slab
                    // types that can make the field visible.
                    if (Position.Geometry.Slab.SlabType == EnumDictionary.SlabTyp.BottomPlate)
                    {
                        (Model as EarthquakeViewModelETAD).IsSigma0Input_Enabled = true;
                    }
                    (Model as EarthquakeViewModelETAD).OnPropertyChanged("IsSigma0Input_Enabled");
                }
            }
        }

        #region Event-Handlers and overridables

        /// <summary>
        /// Runs the checks in order of dependency: visibilities first, then the checkbox value,
        /// then the punching force and soil pressure, which both read the checkbox.
        /// </summary>
        private void OnModelChanged()
        {
            CheckModelVisibilities();
            CheckConstructiveReinforcement();
            CheckPunchingShearforce();
            CheckSigma0();
        }

        private void OnModelChanged(object sender, PropertyChangedEventArgs e)
        {
            switch (e.PropertyName)
            {
                case "IsConstructiveReinforcement":
                    {
                        // The checkbox is stored in the position as IsLoadDin4149, and then the
                        // dependent punching-force and soil-pressure fields are recomputed.
                        Position.Loads.StaticLoad.IsLoadDin4149 = Model.IsConstructiveReinforcement;
                        CheckPunchingShearforce();
                        CheckSigma0();
                        break;
                    }
                case "PunchingShearforce":
                    {
                        double d;
                        // Text that does not parse, such as an empty box, leaves the stored value
                        // unchanged. A parsed number is stored in the unit the view model
                        // currently shows: "12" with the point-load unit set to kN stores 12 kN.
                        if (double.TryParse(Model.PunchingShearforce, out d))
                        {
                            Position.Loads.StaticLoad.PunchingShearforceEarthquake.set_Value(Model.PunchingShearforceUnit, d);
                        }
                        break;
                    }
            }
        }
        #endregion

        #region Language
        /// <summary>
        /// Forwards to the model, whose own refresh re-announces all its properties.
        /// </summary>
        public void RefreshLanguage()
        {
            if (Model != null)
            {
                Model.RefreshLanguage();
            }
        }
        #endregion
    }
}
