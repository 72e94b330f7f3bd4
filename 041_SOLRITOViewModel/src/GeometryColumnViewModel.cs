/*
 * Presents the column geometry of the current Position to a WPF view: for the inputs named a, b, c
 * and e, their angles, the edge flags and the penetration depth it exposes text values, labels,
 * visibility, enable flags and highlight brushes. The numeric unit case and the design code in
 * Position.Common decide which inputs show. ChangePresentation caches visibility in private
 * fields, and setCase reduces the unit case to a column shape that many getters switch on.
 * ModelPropertyChanged reruns both, in that order, when the model, unit case or design code
 * changes, and passes any other change whose name contains "Column." on to OnUpdate. Text setters
 * parse the input and write to Position.Geometry.Column in the main linear unit, or in degrees
 * after the angle is clamped.
 */
using SOLRITO.Contracts;
using SOLRITO.Project;
using SOLRITO.ViewModel.Ressource;
using SellaVia.Measurement;
using System;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using System.Windows.Media;
using SellaVia.Globalization;

namespace SOLRITO.ViewModel
{
    public class GeometryColumnViewModel : ViewModelBase, IFocusableCommandProvider
    {
        #region privat enum
        /// <summary>
        /// Column shape that setCase derives from the unit case: 1–4 give rectangle, 5–7 circle, 8
        /// corner and 9 wallend. Case 10 and any other number fall back to rectangle.
        /// </summary>
        private enum EColumnType
        {
            rectangle =0,
            circle=1,
            corner=2,
            wallend=3
        }
        #endregion

        #region Constructor
        
        /// <summary>
        /// ChangePresentation runs before setCase so the visibility fields are filled before any
        /// refresh that setCase may trigger. FocusService is fetched last and may end up null; the
        /// focus handlers check for that.
        /// </summary>
        public GeometryColumnViewModel()
        {
            // Position and DesignCode are read here, so both must already be available when the
            // view model is constructed.
            ChangePresentation();
            // columnType starts as rectangle (enum value 0), so setCase calls OnUpdate only when
            // the first unit case maps to circle, corner or wallend.
            setCase();
            GotFocusCommand = new ActionCommand(executeGotFocus);
            LostFocusCommand = new ActionCommand(executeLostFocus);
            FocusService = getService<IFocusService>();
        }

        #endregion

        #region Private fields

        /// <summary>
        /// Cached shape read by b_Description, a_Description, b_Visibility, b_Enabled and a. Only
        /// setCase writes it.
        /// </summary>
        private EColumnType columnType;
        private string _thickness = string.Empty;
        private string _width;
        /// <summary>
        /// Visibility fields written by ChangePresentation and returned by the matching
        /// *_Visibility getters. Visibility.Visible is enum value 0, so a field stays Visible until
        /// a unit case from 1 to 10 sets it.
        /// </summary>
        private Visibility _visibleWidth;
        private Visibility _visibleThickness;
        /// <summary>
        /// _visibleRb backs e_Visibility and _visibleRa backs c_Visibility.
        /// </summary>
        private Visibility _visibleRb;
        private Visibility _visibleRa;
        private Visibility _visibleEdgeLR;
        private Visibility _visibleEdgeUD;
        private Visibility _visibleAngleEdgeLR;
        private Visibility _visibleAngleEdgeUD;
        private Visibility _visibleMargeLbl;
        private Visibility _visibleEdgeIsLbl;
        #endregion

        #region Override Methods
        /// <summary>
        /// The unit name passed in is ignored; any unit change re-raises the same fixed set of
        /// properties.
        /// </summary>
        protected override void OnMeasurementUnitChanged(string propertyName)
        {
            fireMeasurementUnitChanged();
        }
        /// <summary>
        /// Only these property names lead to work; every other change is ignored unless its name
        /// contains "Column.".
        /// </summary>
        public override void ModelPropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            switch (e.PropertyName)
            {
                case "IModel":
                    // Presentation is recomputed before setCase so the cached visibility matches
                    // the new state by the time OnUpdate refreshes the view.
                    ChangePresentation();
                    setCase();
                    OnUpdate();
                    break;
                case "Common.UnitCase":
                    ChangePresentation();
                    setCase();
                    // After a unit-case switch both angles are reset to 0 degrees on the model, so
                    // an angle entered for one unit case does not carry into another.
                    Position.Geometry.Column.set_c_Angle(Degree.DEG, 0);
                    Position.Geometry.Column.set_e_Angle(Degree.DEG, 0);
                    OnUpdate();
                    break;
                case "Common.DesignCode":
                    ChangePresentation();
                    setCase();
                    OnUpdate();
                    break;
                case "Common.Product":
                    OnUpdate();
                    break;
                default:
                    // Substring test: any model property whose name contains "Column." (for
                    // example "Column.a") triggers a full OnUpdate, not just a notification for
                    // one field.
                    if (e.PropertyName.Contains("Column."))
                    {
                        OnUpdate();
                    }
                    break;
            }
        }
        #endregion

        #region method
        /// <summary>
        /// Folds the unit case into one of four shapes and refreshes only when the shape actually
        /// changes. For example, moving from unit case 5 to 6 keeps circle and causes no OnUpdate
        /// from here.
        /// </summary>
        private void setCase()
        {
            EColumnType result = EColumnType.rectangle;
            switch (Position.Common.UnitCase)
            {
                case 1:
                case 2:
                case 3:
                case 4:
                    result = EColumnType.rectangle;
                    break;
                case 5:
                case 6:
                case 7:
                    result = EColumnType.circle;
                    break;
                case 8:
                    result = EColumnType.corner;
                    break;
                case 9:
                    result = EColumnType.wallend;
                    break;
                // Unknown unit cases keep the rectangle result, so leaving a circle case for such
                // a number switches the shape back to rectangle.
                default:
                    break;
            }
            if (result != columnType)
            {
                this.columnType = result;
                OnUpdate();
            }
        }

        /// <summary>
        /// Sets the label texts and the visibility of every optional input for the current unit
        /// case, with the design code refining cases 6 and 9. A unit case outside 1–10 leaves all
        /// fields as they were. The step after the switch can hide both angle rows and reset both
        /// model angles, so a call also changes the model and is not only a display change.
        /// </summary>
        private void ChangePresentation()
        {
            switch (Position.Common.UnitCase)
            {
                // Cases 1 and 10 show only the two main dimensions; all edge, margin and angle
                // rows are collapsed.
                case 1:
                    _width = GeometryRessource.ColumnWidth;
                    _thickness = GeometryRessource.ColumnThickness;
                    _visibleWidth = Visibility.Visible;
                    _visibleThickness = Visibility.Visible;
                    _visibleRb = Visibility.Collapsed;
                    _visibleRa = Visibility.Collapsed;
                    _visibleEdgeLR = Visibility.Collapsed;
                    _visibleEdgeUD = Visibility.Collapsed;
                    _visibleAngleEdgeLR = Visibility.Collapsed;
                    _visibleAngleEdgeUD = Visibility.Collapsed;
                    _visibleMargeLbl = Visibility.Collapsed;
                    _visibleEdgeIsLbl = Visibility.Collapsed;
                    break;
                case 2:
                    _width = GeometryRessource.ColumnWidth;
                    _thickness = GeometryRessource.ColumnThickness;
                    _visibleWidth = Visibility.Visible;
                    _visibleThickness = Visibility.Visible;
                    _visibleRb = Visibility.Visible;
                    _visibleRa = Visibility.Collapsed;
                    _visibleEdgeLR = Visibility.Collapsed;
                    _visibleEdgeUD = Visibility.Visible;
                    _visibleAngleEdgeLR = Visibility.Collapsed;
                    _visibleAngleEdgeUD = Visibility.Visible;
                    _visibleMargeLbl = Visibility.Visible;
                    _visibleEdgeIsLbl = Visibility.Visible;
                    break;
                case 3:
                    _width = GeometryRessource.ColumnWidth;
                    _thickness = GeometryRessource.ColumnThickness;
                    _visibleWidth = Visibility.Visible;
                    _visibleThickness = Visibility.Visible;
                    _visibleRb = Visibility.Collapsed;
                    _visibleRa = Visibility.Visible;
                    _visibleEdgeLR = Visibility.Visible;
                    _visibleEdgeUD = Visibility.Collapsed;
                    _visibleAngleEdgeLR = Visibility.Visible;
                    _visibleAngleEdgeUD = Visibility.Collapsed;
                    _visibleMargeLbl = Visibility.Visible;
                    _visibleEdgeIsLbl = Visibility.Visible;
                    break;
                case 4:
                    _width = GeometryRessource.ColumnWidth;
                    _thickness = GeometryRessource.ColumnThickness;
                    _visibleWidth = Visibility.Visible;
                    _visibleThickness = Visibility.Visible;
                    _visibleRb = Visibility.Visible;
                    _visibleRa = Visibility.Visible;
                    _visibleEdgeLR = Visibility.Visible;
                    _visibleEdgeUD = Visibility.Visible;
                    _visibleAngleEdgeLR = Visibility.Visible;
                    _visibleAngleEdgeUD = Visibility.Visible;
                    _visibleMargeLbl = Visibility.Visible;
                    _visibleEdgeIsLbl = Visibility.Visible;
                    break;
                // Cases 5–7 collapse the width row, since a round section uses only the diameter
                // label on the thickness input.
                case 5:
                    _width = GeometryRessource.ColumnWidth;
                    _thickness = GeometryRessource.ColumnDiameter;
                    _visibleWidth = Visibility.Collapsed;
                    _visibleThickness = Visibility.Visible;
                    _visibleRb = Visibility.Collapsed;
                    _visibleRa = Visibility.Collapsed;
                    _visibleEdgeLR = Visibility.Collapsed;
                    _visibleEdgeLR = Visibility.Collapsed;
                    _visibleAngleEdgeLR = Visibility.Collapsed;
                    _visibleAngleEdgeUD = Visibility.Collapsed;
                    _visibleEdgeUD = Visibility.Collapsed;
                    _visibleMargeLbl = Visibility.Collapsed;
                    _visibleEdgeIsLbl = Visibility.Collapsed;
                    break;
                case 6:
                    _width = GeometryRessource.ColumnWidth;
                    _thickness = GeometryRessource.ColumnDiameter;
                    _visibleWidth = Visibility.Collapsed;
                    _visibleThickness = Visibility.Visible;
                    _visibleRb = Visibility.Visible;
                    _visibleRa = Visibility.Collapsed;
                    // Exact matches against this ID list hide the left/right edge choice and its
                    // angle; any other ID shows them.
                    switch (DesignCode.ID)
                    {
                        case "ETA":
                        case "ETAD":
                        case "ETAA":
                        case "ETANOR":
                        case "ETASWE":
                        case "ETAFR":
                        case "ETAIT":
                        case "ETANL":
                        case "ETAPL":
                        case "ETAES":
                        case "SIA 262":
                        case "SIA 262 03":
                        case "SIA 262:2013":
                        case "SIA 262:2013 03":
                            _visibleEdgeLR = Visibility.Collapsed;
                            _visibleAngleEdgeLR = Visibility.Collapsed;
                            break;
                        default:
                            _visibleEdgeLR = Visibility.Visible;
                            _visibleAngleEdgeLR = Visibility.Visible;
                            break;
                    }
                    _visibleEdgeUD = Visibility.Visible;
                    _visibleAngleEdgeUD = Visibility.Visible;
                    _visibleMargeLbl = Visibility.Visible;
                    _visibleEdgeIsLbl = Visibility.Visible;
                    break;
                case 7:
                    _width = GeometryRessource.ColumnWidth;
                    _thickness = GeometryRessource.ColumnDiameter;
                    _visibleWidth = Visibility.Collapsed;
                    _visibleThickness = Visibility.Visible;
                    _visibleRb = Visibility.Visible;
                    _visibleRa = Visibility.Visible;
                    _visibleEdgeLR = Visibility.Visible;
                    _visibleEdgeUD = Visibility.Visible;
                    _visibleAngleEdgeLR = Visibility.Visible;
                    _visibleAngleEdgeUD = Visibility.Visible;
                    _visibleMargeLbl = Visibility.Visible;
                    _visibleEdgeIsLbl = Visibility.Visible;
                    break;
                // Cases 8 and 9 relabel the two dimension rows as wall thickness and spread of
                // influence and collapse both angle rows.
                case 8:
                    _width = GeometryRessource.WallThickness;
                    _thickness = GeometryRessource.SpreadOfInfluence;
                    _visibleWidth = Visibility.Visible;
                    _visibleThickness = Visibility.Visible;
                    _visibleRb = Visibility.Collapsed;
                    _visibleRa = Visibility.Collapsed;
                    _visibleEdgeLR = Visibility.Visible;
                    _visibleEdgeUD = Visibility.Visible;
                    _visibleAngleEdgeLR = Visibility.Collapsed;
                    _visibleAngleEdgeUD = Visibility.Collapsed;
                    _visibleMargeLbl = Visibility.Collapsed;
                    _visibleEdgeIsLbl = Visibility.Visible;
                    break;
                case 9:
                    _width = GeometryRessource.WallThickness;
                    _thickness = GeometryRessource.SpreadOfInfluence;
                    _visibleWidth = Visibility.Visible;
                    _visibleThickness = Visibility.Visible;
                    _visibleRb = Visibility.Collapsed;
                    _visibleRa = Visibility.Collapsed;
                    // Same ID list as case 6, but here only the left/right edge row is affected,
                    // because both angle rows stay collapsed for this case.
                    switch (DesignCode.ID)
                    {
                        case "ETA":
                        case "ETAD":
                        case "ETAA":
                        case "ETANOR":
                        case "ETASWE":
                        case "ETAFR":
                        case "ETAIT":
                        case "ETANL":
                        case "ETAPL":
                        case "ETAES":
                        case "SIA 262":
                        case "SIA 262 03":
                        case "SIA 262:2013":
                        case "SIA 262:2013 03":
                            _visibleEdgeLR = Visibility.Collapsed;
                            break;
                        default:
                            _visibleEdgeLR = Visibility.Visible;
                            break;
                    }
                    _visibleEdgeUD = Visibility.Visible;
                    _visibleAngleEdgeLR = Visibility.Collapsed;
                    _visibleAngleEdgeUD = Visibility.Collapsed;
                    _visibleMargeLbl = Visibility.Collapsed;
                    _visibleEdgeIsLbl = Visibility.Visible;
                    break;
                case 10:
                    _width = GeometryRessource.ColumnWidth;
                    _thickness = GeometryRessource.ColumnThickness;
                    _visibleWidth = Visibility.Visible;
                    _visibleThickness = Visibility.Visible;
                    _visibleRb = Visibility.Collapsed;
                    _visibleRa = Visibility.Collapsed;
                    _visibleEdgeLR = Visibility.Collapsed;
                    _visibleEdgeUD = Visibility.Collapsed;
                    _visibleAngleEdgeLR = Visibility.Collapsed;
                    _visibleAngleEdgeUD = Visibility.Collapsed;
                    _visibleMargeLbl = Visibility.Collapsed;
                    _visibleEdgeIsLbl = Visibility.Collapsed;
                    break;
                default:
                    break;
            }
            // Substring test, unlike the exact lists above: an ID such as "ETAD" counts as
            // containing "ETA". For any ID without it, both angle rows are hidden and both model
            // angles are forced to 0, whatever the unit case selected.
            if (!DesignCode.ID.Contains("ETA"))
            {
                _visibleAngleEdgeLR = Visibility.Collapsed;
                _visibleAngleEdgeUD = Visibility.Collapsed;
                Position.Geometry.Column.set_c_Angle(Degree.DEG, 0);
                Position.Geometry.Column.set_e_Angle(Degree.DEG, 0);
            }

        }

        /// <summary>
        /// Raises change notifications for the dimension, margin and edge bindings in one pass, so
        /// the view re-reads descriptions, values and visibility together.
        /// </summary>
        private void OnPropertyChangedAll()
        {
            OnPropertyChanged(nameof(a_Description));
            OnPropertyChanged(nameof(a_Enabled));
            OnPropertyChanged(nameof(a));
            OnPropertyChanged(nameof(a_Value));
            OnPropertyChanged(nameof(a_Visibility));

            OnPropertyChanged(nameof(b_Description));
            OnPropertyChanged(nameof(b_Enabled));
            OnPropertyChanged(nameof(b));
            OnPropertyChanged(nameof(b_Value));
            OnPropertyChanged(nameof(b_Visibility));

            OnPropertyChanged(nameof(marginLabel_Value));
            OnPropertyChanged(nameof(marginLabel_Visibility));
            OnPropertyChanged(nameof(margin_Description));
            OnPropertyChanged("margin_Name");

            OnPropertyChanged(nameof(c));
            OnPropertyChanged(nameof(c_Value));
            OnPropertyChanged(nameof(c_Visibility));

            OnPropertyChanged(nameof(e));
            OnPropertyChanged(nameof(e_Visibility));

            OnPropertyChanged(nameof(edgeLabel_Value));
            OnPropertyChanged(nameof(edgeLabel_Visibility));
            OnPropertyChanged(nameof(edgeLR_Visibility));
            OnPropertyChanged(nameof(edgeLeft_Description));
            OnPropertyChanged(nameof(edgeLeft_Value));
            OnPropertyChanged(nameof(edgeRight_Description));
            OnPropertyChanged(nameof(edgeRight_Value));
            OnPropertyChanged(nameof(edgeUD_Visibility));
            OnPropertyChanged(nameof(edgeUp_Description));
            OnPropertyChanged(nameof(edgeUp_Value));
            OnPropertyChanged(nameof(edgeDown_Description));
            OnPropertyChanged(nameof(edgeDown_Value));
        }

        /// <summary>
        /// Returns early when Position is null, because every value getter below reads from
        /// Position.Geometry.Column.
        /// </summary>
        private void fireMeasurementUnitChanged()
        {
            if (Position is null)
            {
                return;
            }
            
            // Only values held in the main linear unit are re-raised; the angle values are always
            // read in degrees and do not change with the linear unit.
            OnPropertyChanged(nameof(LinearMeasureUnit));

            OnPropertyChanged(nameof(a_Value));
            OnPropertyChanged(nameof(b_Value));
            

            OnPropertyChanged(nameof(c_Value));
            OnPropertyChanged(nameof(e_Value));
            OnPropertyChanged(nameof(PenetrationDepth_Value));
        }
        #endregion

        public string LinearMeasureUnit
        {
            // Wraps the symbol of the current main linear unit in square brackets, for use as a
            // unit caption.
            get { return $"[{((MeasurementUnit)MeasurementService.MainLinearUnit).Symbol}]"; }
        }
        public string DegreeMeasureUnit
        {
            get { return $"[{((MeasurementUnit)Degree.DEG).Symbol}]"; }
        }

        public string Column_Header
        {
            get { return GeometryRessource.Column; }
        }


        #region prop b
        /// <summary>
        /// The label depends on the cached shape: circle gives an empty label because the b row is
        /// hidden for circles anyway. The corner and wallend labels are the reverse of those
        /// ChangePresentation assigns in cases 8 and 9.
        /// </summary>
        public string b_Description
        {
            get
            {
                switch (this.columnType)
                {
                    case EColumnType.rectangle:
                        return GeometryRessource.ColumnWidth;
                    case EColumnType.circle:
                        return string.Empty;
                    case EColumnType.corner:
                        return GeometryRessource.WallThickness;
                    case EColumnType.wallend:
                        return GeometryRessource.SpreadOfInfluence;
                    default:
                        return GeometryRessource.ColumnWidth;
                }
            }
        }
        /// <summary>
        /// In unit case 9 the roles swap: this input returns the "Column.a" variable name and the a
        /// input returns "Column.b". The focus handlers use the same swap.
        /// </summary>
        public IVarNameWrapper b
        {
            get 
            {
                if (Position.Common.UnitCase == 9)
                {
                    return VarNameService["Column.a"];    
                }

                return VarNameService["Column.b"];
            }
         }
        public string b_Value
        {
            // Reads the column through its unit-aware indexer rather than a get_b call, then
            // formats the number with GiveRelevantDecimalPlaces.
            get { return GiveRelevantDecimalPlaces(Position.Geometry.Column[MeasurementService.MainLinearUnit]); }
            set
            {
                double tmp;
                // Text that does not parse as a double is dropped silently, so the model keeps its
                // old value.
                if (double.TryParse(value, out tmp))
                {
                    Position.Geometry.Column[MeasurementService.MainLinearUnit] = tmp;
                }
            }
        }
        public Visibility b_Visibility
        {
            get
            {
                // Visibility depends only on the cached shape; the setter writes _visibleWidth,
                // which this getter never reads.
                if (this.columnType == EColumnType.circle)
                {
                    return Visibility.Collapsed;
                }
                return Visibility.Visible;
            }
            set
            {
                this._visibleWidth = value;
            }
        }

        public string AutoB_Description { get => Ressource.HDB_SRessource.Auto; }
        /// <summary>
        /// Bound to the same model flag as IsAutoA_Value; only the checkbox shown for the current
        /// unit case lets the user change it.
        /// </summary>
        public bool IsAutoB_Value
        {
            get => Position.Geometry.Column.IsAutoInfluence;
            set => Position.Geometry.Column.IsAutoInfluence = value;
        }
        public bool IsAutoB_Visible
        {
            get => Position.Common.UnitCase == 9;
        }

        public bool IsBInput_Enabled
        {
            // && binds tighter than ||, so this reads as (auto visible and auto off) or (auto
            // hidden and not MB-controlled). In unit case 9 with IsAutoInfluence true the result
            // is false; outside case 9 it equals !IsMBControled.
            get => IsAutoB_Visible && !IsAutoB_Value || !IsAutoB_Visible && !IsMBControled;
        }
        public bool b_Enabled
        {
            get 
            {
                // A circle has no b input, so the row is disabled whatever the MB-control state.
                if (this.columnType == EColumnType.circle)
                {
                    return false;
                }
                return !IsMBControled;
            }
        }
        public Brush b_Background
        {
            get
            {
                // Highlights the row yellow when the column's missing-property list contains "b",
                // which is what nameof(b) yields. The key stays "b" even in unit case 9, where
                // this input shows the "Column.a" name.
                if (((AMissingPropertyBase)Position.Geometry.Column).MissingProperties.Contains(nameof(b)))
                {
                    return Brushes.Yellow;
                }
                return Brushes.White;
            }
        }
        #endregion

        #region prop a
        public string a_Description
        {
            get
            {
                // Picks the label for the a row from the cached shape; circles show the diameter
                // label here.
                switch (this.columnType)
                {
                    case EColumnType.rectangle:
                        return GeometryRessource.ColumnThickness;
                    case EColumnType.circle:
                        return GeometryRessource.ColumnDiameter;
                    case EColumnType.corner:
                        return GeometryRessource.SpreadOfInfluence;
                    case EColumnType.wallend:
                        return GeometryRessource.WallThickness;
                    default:
                        return GeometryRessource.ColumnThickness;
                }
            }
        }
        public IVarNameWrapper a
        {
            get 
            {
                // The unit case 9 swap is checked before the shape, so a wallend returns
                // "Column.b" here. Circles return "Column.d", and every other shape returns
                // "Column.a".
                if (Position.Common.UnitCase ==9)
                {
                    return VarNameService["Column.b"];
                }
                switch (this.columnType)
                {
                    case EColumnType.circle:
                        return VarNameService["Column.d"];
                    case EColumnType.rectangle:
                        break;
                    default:
                        break;
                }
                return VarNameService["Column.a"];
            }
        }
        public string a_Value
        {
            // Reads the value through get_a in the main linear unit, whichever variable name a
            // returns, and formats it with GiveRelevantDecimalPlaces.
            get 
            { return GiveRelevantDecimalPlaces(Position.Geometry.Column.get_a(MeasurementService.MainLinearUnit)); }
            set
            {
                double tmp;
                if (double.TryParse(value, out tmp))
                {
                    // Only parsed numbers reach the model; no range check is done here.
                    Position.Geometry.Column.set_a(MeasurementService.MainLinearUnit, tmp);
                }
            }
        }
        public bool a_Enabled
        {
            get 
            {
                return !IsMBControled;
            }
        }

        public string AutoA_Description { get => Ressource.HDB_SRessource.Auto; }
        public bool IsAutoA_Value
        {
            get => Position.Geometry.Column.IsAutoInfluence;
            set => Position.Geometry.Column.IsAutoInfluence = value;
        }
        public bool IsAutoA_Visible
        {
            // Shown only in unit case 8, the counterpart of IsAutoB_Visible in case 9.
            get => Position.Common.UnitCase == 8;
        }

        public bool IsAInput_Enabled
        {
            // Same logic as IsBInput_Enabled: in unit case 8 the input follows the auto flag,
            // otherwise it follows IsMBControled.
            get => IsAutoA_Visible && !IsAutoA_Value || !IsAutoA_Visible && !IsMBControled;
        }

        public Visibility a_Visibility
        {
            // Always Visible; the setter writes _visibleThickness, which this getter does not
            // read.
            get { return Visibility.Visible; }
            set { this._visibleThickness = value; }
        }

        public Brush a_Background
        {
            get
            {
                if (((AMissingPropertyBase)Position.Geometry.Column).MissingProperties.Contains(nameof(a)))
                {
                    return Brushes.Yellow;
                }
                return Brushes.White;
            }
        }
        #endregion

        #region prop marge
        public string marginLabel_Value
        {
            get
            {
                return GeometryRessource.MarginOfSupport;
            }
        }
        public Visibility marginLabel_Visibility
        {
            get
            {
                // Visible in cases 2, 3, 4, 6 and 7 as set by ChangePresentation; collapsed in 1,
                // 5, 8, 9 and 10.
                return this._visibleMargeLbl;
            }
        }
        public string margin_Description
        {
            get
            {
                return GeometryRessource.DistanceFromEdge;
            }
        } 
        public string margin_Angle_Description
        {
            get
            {
                return "Neigung";
            }
        } 
        #endregion 

        #region e
        public IVarNameWrapper e
        {
            // Always the "Column.e" variable name, regardless of unit case.
            get { return VarNameService["Column.e"]; }
        }
        public string e_Value
        {
            get { return GiveRelevantDecimalPlaces(Position.Geometry.Column.get_e(MeasurementService.MainLinearUnit)); }
            set
            {
                double tmp;
                // Writes only when the parsed value differs from the stored one in the same unit,
                // so typing the current value back does not touch the model.
                if (double.TryParse(value, out tmp)&&
                    Position.Geometry.Column.get_e(MeasurementService.MainLinearUnit) != tmp)
                {
                    Position.Geometry.Column.set_e(MeasurementService.MainLinearUnit, tmp);
                }
            }
        }
        public Visibility e_Visibility
        {
            get
            {
                // Driven by _visibleRb, which ChangePresentation shows in cases 2, 4, 6 and 7.
                return this._visibleRb;
            }
        }
        public Brush e_Background
        {
            get
            {
                if (((AMissingPropertyBase)Position.Geometry.Column).MissingProperties.Contains(nameof(e)))
                {
                    return Brushes.Yellow;
                }
                return Brushes.White;
            }
        }
        #endregion

        #region c
        public IVarNameWrapper c
        {
            // Always the "Column.c" variable name, regardless of unit case.
            get { return VarNameService["Column.c"]; }
        }
        public string c_Value
        {
            get { return GiveRelevantDecimalPlaces(Position.Geometry.Column.get_c(MeasurementService.MainLinearUnit)); }
            set
            {
                double tmp;
                // Like e_Value, the model is written only when the parsed value actually differs.
                if (double.TryParse(value, out tmp) &&
                    Position.Geometry.Column.get_c(MeasurementService.MainLinearUnit) != tmp)
                {
                    Position.Geometry.Column.set_c(MeasurementService.MainLinearUnit, tmp);
                }
            }
        }
        /// <summary>
        /// Angle in degrees. The entry is clamped by CheckLimits_c_Angle_Value before it is
        /// compared and stored.
        /// </summary>
        public string c_Angle_Value
        {
            get 
            {
                return GiveRelevantDecimalPlaces(Position.Geometry.Column.get_c_Angle(Degree.DEG));
            }
            set
            {
                double tmp;
                if (double.TryParse(value, out tmp))
                {
                    tmp = CheckLimits_c_Angle_Value(tmp);
                    if (Position.Geometry.Column.get_c_Angle(Degree.DEG) != tmp)
                    {
                        Position.Geometry.Column.set_c_Angle(Degree.DEG, tmp);
                        // Raised after storing so the bound field shows the clamped number. For
                        // example, in unit case 3 an entry of 60 is stored and shown as 45.
                        OnPropertyChanged(nameof(c_Angle_Value));
                    }
                }
            }
        }
        /// <summary>
        /// Angle in degrees, clamped by CheckLimits_e_Angle_Value; it interacts with c_Angle_Value
        /// in unit cases 4 and 7, where each limit depends on the other angle.
        /// </summary>
        public string e_Angle_Value
        {
            get
            {
                return GiveRelevantDecimalPlaces(Position.Geometry.Column.get_e_Angle(Degree.DEG));
            }
            set
            {
                double tmp;
                if (double.TryParse(value, out tmp))
                {
                    tmp = CheckLimits_e_Angle_Value(tmp);
                    if (Position.Geometry.Column.get_e_Angle(Degree.DEG) != tmp)
                    {
                        Position.Geometry.Column.set_e_Angle(Degree.DEG, tmp);
                        // Notifies its own property so a clamped result, such as 45 for an entry
                        // of 60 in case 2, replaces the typed text.
                        OnPropertyChanged(nameof(e_Angle_Value));
                    }
                }
            }
        }
        public Visibility c_Visibility
        {
            get
            {
                // Driven by _visibleRa, which ChangePresentation shows in cases 3, 4 and 7.
                return this._visibleRa;
            }
        }
        public Brush c_Background
        {
            get
            {
                if (((AMissingPropertyBase)Position.Geometry.Column).MissingProperties.Contains(nameof(c)))
                {
                    return Brushes.Yellow;
                }
                return Brushes.White;
            }
        }
        #endregion

        #region prop edges
        public string edgeLabel_Value
        {
            get
            {
                return GeometryRessource.TheEdgeIs;
            }
        }
        public Visibility edgeLabel_Visibility
        {
            get
            {
                // The "edge is" caption is visible in every case that shows an edge choice: 2, 3,
                // 4, 6, 7, 8 and 9.
                return this._visibleEdgeIsLbl;
            }
        }
        public string edgeLeft_Description
        {
            get
            {
                return GeometryRessource.Left;
            }
        }
        /// <summary>
        /// Selecting left always clears right. In unit cases 6 and 9 it also clears up and down, so
        /// only one edge flag remains set. Clearing left changes only left.
        /// </summary>
        public bool edgeLeft_Value
        {
            get
            {
                return Position.Geometry.Column.IsEdgeLeft;
            }
            set
            {
                if (value)
                {
                    if (Position.Geometry.Column.IsEdgeLeft != value)
                    {
                        // The exclusive rule applies only in these two unit cases; elsewhere one
                        // left/right flag can be set together with an up/down flag.
                        if (Position.Common.UnitCase == 6 || Position.Common.UnitCase==9)
                        {
                            Position.Geometry.Column.IsEdgeDown = !value;
                            Position.Geometry.Column.IsEdgeUp = !value;
                            OnPropertyChanged(nameof(edgeUp_Value));
                            OnPropertyChanged(nameof(edgeDown_Value));
                        }
                        // The opposite side is cleared before left is set, and its notification is
                        // raised so its checkbox unticks.
                        Position.Geometry.Column.IsEdgeRight = !value;
                        Position.Geometry.Column.IsEdgeLeft = value;
                        OnPropertyChanged(nameof(edgeRight_Value));
                    }
                }
                else
                {
                    if(Position.Geometry.Column.IsEdgeLeft != value)
                    {
                        Position.Geometry.Column.IsEdgeLeft = value;
                    }
                }
            }
        }
        public string edgeRight_Description
        {
            get
            {
                return GeometryRessource.Right;
            }
        }
        /// <summary>
        /// Mirror of edgeLeft_Value: setting right clears left, and in unit cases 6 and 9 also
        /// clears up and down.
        /// </summary>
        public bool edgeRight_Value
        {
            get
            {
                return Position.Geometry.Column.IsEdgeRight;
            }
            set
            {
                if (value)
                {
                    if (Position.Geometry.Column.IsEdgeRight != value)
                    {
                        if (Position.Common.UnitCase == 6 || Position.Common.UnitCase == 9)
                        {
                            Position.Geometry.Column.IsEdgeUp = !value;
                            Position.Geometry.Column.IsEdgeDown = !value;
                            OnPropertyChanged(nameof(edgeUp_Value));
                            OnPropertyChanged(nameof(edgeDown_Value));

                        }
                        Position.Geometry.Column.IsEdgeLeft = !value;
                        Position.Geometry.Column.IsEdgeRight = value;
                        OnPropertyChanged(nameof(edgeLeft_Value));
                    }
                }
                else
                {
                    if (Position.Geometry.Column.IsEdgeRight != value)
                    {
                        Position.Geometry.Column.IsEdgeRight = value;
                    }
                }
            }
        }

        public Visibility edgeLR_Visibility
        {
            get
            {
                // Collapsed for cases 1, 2, 5 and 10, and for cases 6 and 9 under the listed
                // design-code IDs.
                return this._visibleEdgeLR;
            }
        }
        public Visibility edgeLR_Angle_Visibility
        {
            get
            {
                // Also collapsed whenever the design code ID lacks "ETA", because
                // ChangePresentation overrides it last.
                return this._visibleAngleEdgeLR;
            }
        }


        public string edgeUp_Description
        {
            get
            {
                return GeometryRessource.Up;
            }
        }
        /// <summary>
        /// Setting up clears down. In unit cases 6 and 9 it also clears left and right, which keeps
        /// one edge flag at most.
        /// </summary>
        public bool edgeUp_Value
        {
            get
            {
                return Position.Geometry.Column.IsEdgeUp;
            }
            set
            {
                if (value)
                {
                    if (Position.Geometry.Column.IsEdgeUp != value)
                    {
                        if (Position.Common.UnitCase == 6 || Position.Common.UnitCase == 9)
                        {

                            Position.Geometry.Column.IsEdgeLeft = !value;
                            Position.Geometry.Column.IsEdgeRight = !value;
                            OnPropertyChanged(nameof(edgeLeft_Value));
                            OnPropertyChanged(nameof(edgeRight_Value));
                        }
                        Position.Geometry.Column.IsEdgeDown = !value;
                        Position.Geometry.Column.IsEdgeUp = value;
                        OnPropertyChanged(nameof(edgeDown_Value));
                    }
                }
                else
                {
                    if(Position.Geometry.Column.IsEdgeUp != value)
                    {
                        Position.Geometry.Column.IsEdgeUp = value;
                    }
                }
            }
        }
        public string edgeDown_Description
        {
            get
            {
                return GeometryRessource.Down;
            }
        }
        /// <summary>
        /// Mirror of edgeUp_Value: setting down clears up, and in unit cases 6 and 9 also clears
        /// left and right.
        /// </summary>
        public bool edgeDown_Value
        {
            get
            {
                return Position.Geometry.Column.IsEdgeDown;
            }
            set
            {
                if (value)
                {
                    if (Position.Geometry.Column.IsEdgeDown != value)
                    {
                        if (Position.Common.UnitCase == 6 || Position.Common.UnitCase == 9)
                        {
                            Position.Geometry.Column.IsEdgeLeft = !value;
                            Position.Geometry.Column.IsEdgeRight = !value;
                            OnPropertyChanged(nameof(edgeLeft_Value));
                            OnPropertyChanged(nameof(edgeRight_Value));
                        }
                        Position.Geometry.Column.IsEdgeUp = !value;
                       Position.Geometry.Column.IsEdgeDown = value;
                        OnPropertyChanged(nameof(edgeUp_Value));
                    }
                }
                else
                {
                    if (Position.Geometry.Column.IsEdgeDown != value)
                    {
                        Position.Geometry.Column.IsEdgeDown = value;
                    }
                }
            }
        }
        public Visibility edgeUD_Visibility
        {
            get
            {
                // Visible for cases 2, 4, 6, 7, 8 and 9, and collapsed for 1, 3, 5 and 10.
                return this._visibleEdgeUD;
            }
        }
        public Visibility edgeUD_Angle_Visibility
        {
            get
            {
                // Hidden outside cases 2, 4, 6 and 7, and whenever the design code ID lacks "ETA".
                return this._visibleAngleEdgeUD;
            }
        }

        #endregion

        #region PenetrationDepth
        public string PenetrationDepth_Description
        {
            get
            {
                return GeneralRessource.PenetrationDepth;
            }
        }
        public IVarNameWrapper PenetrationDepth
        {
            get
            {
                // Fixed "Column.PenetrationDepth" variable name; the focus handlers pass such
                // names straight through outside unit case 9.
                return VarNameService["Column.PenetrationDepth"];
            }
        }
        public string PenetrationDepth_Value
        {
            get
            {
                return GiveRelevantDecimalPlaces(Position.Geometry.Column.get_PenetrationDepth(MeasurementService.MainLinearUnit));
            }
            set
            {
                double tmp;
                // Unparsable text is ignored; parsed values are written in the main linear unit
                // without a range check.
                if (double.TryParse(value, out tmp))
                {
                    Position.Geometry.Column.set_PenetrationDepth(MeasurementService.MainLinearUnit, tmp);
                }
            }
        }
        public Visibility PenetrationDepth_Visibility
        {
            get
            {
                // Exact string comparison on Position.Common.DesignCode, not the substring test
                // used in ChangePresentation. For example, "ETAD" is not in this list and gives
                // Collapsed.
                if (Position.Common.DesignCode == "EC2SWE" ||
                    Position.Common.DesignCode == "ETANOR" ||
                    Position.Common.DesignCode == "ETASWE" ||
                    Position.Common.DesignCode == "SIA 262" ||
                    Position.Common.DesignCode == "SIA 262 03" ||
                    Position.Common.DesignCode == "SIA 262:2013" ||
                    Position.Common.DesignCode == "SIA 262:2013 03" ||
                    Position.Common.DesignCode == "ETA" ||
                    Position.Common.DesignCode == "ETAA" ||
                    Position.Common.DesignCode == "ETAFR" ||
                    Position.Common.DesignCode == "ETAIT" ||
                    Position.Common.DesignCode == "ETANL" ||
                    Position.Common.DesignCode == "ETAPL" ||
                    Position.Common.DesignCode == "ETAES"
                    )

                {
                    return Visibility.Visible;
                }
                return Visibility.Collapsed;
            }
        }
        public bool PenetrationDepth_Enabled
        {
            get
            {
                return true;
            }
        }
        public Brush PenetrationDepth_Background
        {
            get
            {
                // Yellow when "PenetrationDepth" is listed as missing on the column, and white
                // otherwise.
                if (((AMissingPropertyBase)Position.Geometry.Column).MissingProperties.Contains(nameof(PenetrationDepth)))
                {
                    return Brushes.Yellow;
                }
                return Brushes.White;
            }
        }
        #endregion

        #region Commands
        /// <summary>
        /// Set once in the constructor from getService; when it is null both focus handlers do
        /// nothing.
        /// </summary>
        protected IFocusService FocusService { get; set; }
        public ICommand GotFocusCommand { get; private set; }
        public ICommand LostFocusCommand { get; private set; }
        /// <summary>
        /// Forwards a focus request for the variable name carried by the parameter. In unit case 9,
        /// "Column.a" and "Column.b" are swapped to match the swapped a and b inputs, so the
        /// service gets the name the model uses.
        /// </summary>
        private void executeGotFocus(object parameter)
        {
            // A null parameter or a missing service makes the call a no-op, so the command cannot
            // throw on an unbound parameter here.
            if (parameter != null && this.FocusService != null)
            {
                if (Position.Common.UnitCase == 9)
                {
                    if (parameter.ToString() == "Column.a")
                    {
                        this.FocusService.Focus(null, "Column.b");
                    }
                    else if (parameter.ToString() == "Column.b")
                    {
                        this.FocusService.Focus(null, "Column.a");
                    }
                    else
                    {
                        this.FocusService.Focus(null, parameter.ToString());
                    }
                }
                else
                {
                    this.FocusService.Focus(null, parameter.ToString());
                }
            }
        }

        /// <summary>
        /// Mirror of executeGotFocus for leaving a field: the same swap of "Column.a" and
        /// "Column.b" in unit case 9, and UnFocus instead of Focus.
        /// </summary>
        private void executeLostFocus(object parameter)
        {
            if (parameter != null && this.FocusService != null)
            {
                if (Position.Common.UnitCase == 9)
                {
                    if (parameter.ToString() == "Column.a")
                    {
                        this.FocusService.UnFocus(null, "Column.b");
                    }
                    else if (parameter.ToString() == "Column.b")
                    {
                        this.FocusService.UnFocus(null, "Column.a");
                    }
                    else
                    {
                        this.FocusService.UnFocus(null, parameter.ToString());
                    }
                }
                else
                {
                    this.FocusService.UnFocus(null, parameter.ToString());
                }
            }
        }
        #endregion

        #region private method

        /// <summary>
        /// Clamps a c angle entry in degrees. Case 3 limits it to ±45; for example, 60 gives 45 and
        /// −50 gives −45. Cases 4 and 7 first check the angle formed with the current e angle and
        /// may return early, bypassing the ±89 limit. Every other case limits to ±89.
        /// </summary>
        private double CheckLimits_c_Angle_Value(double value)
        {
            double result;
            switch (Position.Common.UnitCase)
            {
                case 3:
                    if (value < 0)
                    {
                        result = Math.Max(value, -45);
                    }
                    else
                    {
                        result = Math.Min(value, 45);
                    }
                    break;
                case 4:
                case 7:
                    // With up+left or down+right edges the combined angle is 90 − c + e. With e =
                    // 0 and an entry of 60 it is 30, below 45, so 90 + 0 − 45 = 45 is returned. An
                    // entry of −100 gives 190, above 175, so −85 is returned.
                    if((Position.Geometry.Column.IsEdgeUp && Position.Geometry.Column.IsEdgeLeft) || 
                        (Position.Geometry.Column.IsEdgeDown && Position.Geometry.Column.IsEdgeRight))
                    {
                        var valueCalc = 90 - value + Position.Geometry.Column.get_e_Angle(Degree.DEG);
                        if (valueCalc < 45)
                        {
                            return 90 + Position.Geometry.Column.get_e_Angle(Degree.DEG) - 45;
                        }
                        else if (valueCalc > 175)
                        {
                            return 90 + Position.Geometry.Column.get_e_Angle(Degree.DEG) - 175;
                        }
                    }
                    else
                    {
                        // For the other edge pairs the combined angle is 90 + c − e. With e = 10
                        // and an entry of −50 it is 30, so 45 + 10 − 90 = −35 is returned, which
                        // brings the combined angle back to exactly 45.
                        var valueCalc = 90 + value - Position.Geometry.Column.get_e_Angle(Degree.DEG);
                        if (valueCalc < 45)
                        {
                            return 45 + Position.Geometry.Column.get_e_Angle(Degree.DEG) - 90;
                        }
                        else if (valueCalc > 175)
                        {
                            return 175 + Position.Geometry.Column.get_e_Angle(Degree.DEG) - 90;
                        }
                    }
                    // Reached when the combined angle lies within 45–175; the value is then still
                    // held to ±89.
                    if (value < 0)
                    {
                        result = Math.Max(value, -89);
                    }
                    else
                    {
                        result = Math.Min(value, 89);
                    }
                    break;
                default:
                    if (value < 0)
                    {
                        result = Math.Max(value, -89);
                    }
                    else
                    {
                        result = Math.Min(value, 89);
                    }
                    break;
            }
            return result;
        }

        /// <summary>
        /// Clamps an e angle entry in degrees. Cases 2 and 6 limit it to ±45. Cases 4 and 7 keep
        /// the combined angle with the current c angle within 45–175 by returning early, otherwise
        /// the value is held to ±89. All other cases use ±89.
        /// </summary>
        private double CheckLimits_e_Angle_Value(double value)
        {
            double result;
            switch (Position.Common.UnitCase)
            {
                case 2:
                case 6:
                    if (value < 0)
                    {
                        result = Math.Max(value, -45);
                    }
                    else
                    {
                        result = Math.Min(value, 45);
                    }
                    break;
                case 4:
                case 7:
                    // The signs are the reverse of the c check: with up+left or down+right the
                    // combined angle is 90 + e − c. With c = 0 and an entry of −60 it is 30, so 45
                    // + 0 − 90 = −45 is returned.
                    if ((Position.Geometry.Column.IsEdgeUp && Position.Geometry.Column.IsEdgeLeft) ||
                        (Position.Geometry.Column.IsEdgeDown && Position.Geometry.Column.IsEdgeRight))
                    {
                        var valueCalc = 90 + value - Position.Geometry.Column.get_c_Angle(Degree.DEG);
                        if (valueCalc < 45)
                        {
                            return 45 + Position.Geometry.Column.get_c_Angle(Degree.DEG) - 90;
                        }
                        else if (valueCalc > 175)
                        {
                            return 175 + Position.Geometry.Column.get_c_Angle(Degree.DEG) - 90;
                        }
                    }
                    else
                    {
                        // Otherwise the combined angle is 90 − e + c. With c = 0 and an entry of
                        // 60 it is 30, so 90 + 0 − 45 = 45 is returned; an entry of −100 gives
                        // 190, so −85 is returned.
                        var valueCalc = 90 - value + Position.Geometry.Column.get_c_Angle(Degree.DEG);
                        if (valueCalc < 45)
                        {
                            return 90 + Position.Geometry.Column.get_c_Angle(Degree.DEG) - 45;
                        }
                        else if (valueCalc > 175)
                        {
                            return 90 + Position.Geometry.Column.get_c_Angle(Degree.DEG) - 175;
                        }

                    }
                    // Reached only when the combined angle is already within 45–175; the ±89 limit
                    // then applies as in the default case.
                    if (value < 0)
                    {
                        result = Math.Max(value, -89);
                    }
                    else
                    {
                        result = Math.Min(value, 89);
                    }
                    break;
                default:
                    if (value < 0)
                    {
                        result = Math.Max(value, -89);
                    }
                    else
                    {
                        result = Math.Min(value, 89);
                    }
                    break;
            }
            return result;
        }
        #endregion
    }
}
