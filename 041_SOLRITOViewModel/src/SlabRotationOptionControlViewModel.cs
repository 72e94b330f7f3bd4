namespace SOLRITO.ViewModel
{

    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Windows;
    using System.Windows.Data;

    using ASFrame.Formula;
    using ASFrame.Windows.ViewModels;
    using SOLRITO.Contracts;
    using SOLRITO.Project;
    using SOLRITO.ViewModel.Ressource;
    using SellaVia.Measurement;

    /// <summary>
    /// Slab rotation option control:ViewModel
    /// </summary>
    public class SlabRotationOptionControlViewModel : ViewModelBase
    {
        #region m_approximationLevelView

        /// <summary>
        /// The m_approximation level view
        /// </summary>
        private ICollectionView m_approximationLevelView;

        #endregion m_approximationLevelView

        #region m_option

        /// <summary>
        /// The m_option
        /// </summary>
        private SIA262_2013Option m_option;

        #endregion m_option

        #region plusService
        private IPlusService plusService;
        #endregion

        #region m_msdX

        /// <summary>
        /// The m_msd x
        /// </summary>
        private IOperand m_msdX = new VarnameOperand ()
        {
            Name = "m",
            Index = "sd, x"
        };

        #endregion m_msdX

        #region m_msdY

        /// <summary>
        /// The m_msd y
        /// </summary>
        private IOperand m_msdY = new VarnameOperand ()
        {
            Name = "m",
            Index = "sd, Y"
        };

        #endregion m_msdY

        #region m_rsX

        /// <summary>
        /// The m_rs x
        /// </summary>
        private IOperand m_rsX = new VarnameOperand ()
        {
            Name = "r",
            Index = "s, x"
        };

        #endregion m_rsX

        #region m_rsY

        /// <summary>
        /// The m_rs y
        /// </summary>
        private IOperand m_rsY = new VarnameOperand ()
        {
            Name = "r",
            Index = "s, Y"
        };

        #endregion m_rsY

        /// <summary>
        /// Initializes a new instance of the <see cref="SlabRotationOptionControlViewModel"/> class.
        /// </summary>
        public SlabRotationOptionControlViewModel ()
        {
            // In the designer there is no service or option, so the approximation level view stays
            // null.
            if ( IsDesignMode )
            {
                return;
            }

            plusService = ApplicationServices.GetInstance ().GetService ( typeof ( IPlusService ) ) as IPlusService;

            if ( plusService != null )
            {
                // The design code availability also affects licensing, so it triggers a refilter
                // alongside unlock and activation.
                plusService.PropertyChanged += ( o, e ) =>
                {
                    switch ( e.PropertyName )
                    {
                        case nameof ( plusService.IsUnlock ):
                        case nameof ( plusService.IsActive ):
                        case nameof ( plusService.IsAllAvailableDesignCodes ):
                            this.ApproximationLevel_View.Refresh ();
                            break;
                    }
                };
            }
            // The approximation levels are 1 to 3. Level 3 additionally shows the moment and zero
            // point inputs.
            CollectionViewSource approximationLevelViewSource = new CollectionViewSource ();

            approximationLevelViewSource.Source = new List<int>
            {
                1,
                2,
                3
            };

            // This goes through the property setter, so the CurrentChanged handler gets attached.
            ApproximationLevel_View = approximationLevelViewSource.View;

            // This must come after the view is created, because the Option setter moves the view's
            // current item to the stored level.
            Option = Position.Options.Current as SIA262_2013Option;
        }

        /// <summary>
        /// Gets the slab rotation_ header.
        /// </summary>
        /// <value>The slab rotation_ header.</value>
        public string SlabRotation_Header => GeneralRessource.SlabRotation;

        /// <summary>
        /// Gets the unit of measurement for the m_line moment.
        /// </summary>
        /// <value>The line moment unit.</value>
        public MeasurementUnit<LineMoment> LineMomentUnit => MeasurementService.LineMomentUnit;

        /// <summary>
        /// Gets the main linear unit.
        /// </summary>
        /// <value>The main linear unit.</value>
        public MeasurementUnit<Linear> MainLinearUnit => MeasurementService.MainLinearUnit;

        /// <summary>
        /// Gets the line moment unit_ value.
        /// </summary>
        /// <value>The line moment unit_ value.</value>
        public string LineMomentUnit_Value => $"[{LineMomentUnit.Symbol}]";

        /// <summary>
        /// Gets the main linear unit_ value.
        /// </summary>
        /// <value>The main linear unit_ value.</value>
        public string MainLinearUnit_Value => $"[{MainLinearUnit.Symbol}]";

        /// <summary>
        /// Gets the level of the approximation_ description.
        /// </summary>
        /// <value>The level of the approximation_ description.</value>
        public string ApproximationLevel_Description => GeneralRessource.SlabRotation_ApproximationLevel;

        /// <summary>
        /// Gets or sets the approximation level_ view.
        /// </summary>
        /// <value>The approximation level_ view.</value>
        public ICollectionView ApproximationLevel_View
        {
            get => m_approximationLevelView;
            set
            {
                // Assigning the same view again does nothing, which avoids attaching the handler
                // twice.
                if (value != ApproximationLevel_View)
                {
                    if (ApproximationLevel_View != null)
                    {
                        // Detach from the old view so its selection changes no longer write into
                        // the option.
                        ApproximationLevel_View.CurrentChanged -= OnApproximationLevelCurrentChanged;
                    }

                    m_approximationLevelView = value;

                    if (ApproximationLevel_View != null)
                    {
                        ApproximationLevel_View.CurrentChanged += OnApproximationLevelCurrentChanged;
                    }
                }
            }
        }

        /// <summary>
        /// 補強によって変形能力を確保する
        /// </summary>
        public string SecuringDeformabilityWithReinforcement
        {
            get => GeneralRessource.SecuringDeformabilityWithReinforcement;
        }

        /// <summary>
        /// Gets the bending moment_ description.
        /// </summary>
        /// <value>The bending moment_ description.</value>
        public string BendingMoment_Description => string.Format(GeneralRessource.SlabRotation_BendingMoment_Format, Environment.NewLine);

        /// <summary>
        /// Gets or sets the bending moment x_ value.
        /// </summary>
        /// <value>The bending moment x_ value.</value>
        public string BendingMomentX_Value
        {
            // With no SIA 262 option loaded, the field shows "0" and edits are ignored.
            get => Option is null ? "0" : GiveRelevantDecimalPlaces(Option.MsdX.get_Value(LineMomentUnit));
            set
            {
                // Text that does not parse is dropped silently and the stored moment stays
                // unchanged. The number is read in the current line moment unit.
                if (double.TryParse(value, out double result))
                {
                    if (Option is not null)
                    {
                        // The model is only written when the number actually differs, which avoids
                        // redundant model change notifications.
                        if (Option.MsdX.get_Value(LineMomentUnit) != result)
                        {
                            Option.MsdX.set_Value(LineMomentUnit, result);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets the bending moment y_ value.
        /// </summary>
        /// <value>The bending moment y_ value.</value>
        public string BendingMomentY_Value
        {
            get => Option is null ? "0" : GiveRelevantDecimalPlaces(Option.MsdY.get_Value(LineMomentUnit));
            set
            {
                // The same parsing and no-change rules as the x moment apply here.
                if (double.TryParse(value, out double result))
                {
                    if (Option is not null)
                    {
                        if (Option.MsdY.get_Value(LineMomentUnit) != result)
                        {
                            Option.MsdY.set_Value(LineMomentUnit, result);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Gets the msd x.
        /// </summary>
        /// <value>The msd x.</value>
        public IOperand MsdX
        {
            get => m_msdX;
        }

        /// <summary>
        /// Gets the msd y.
        /// </summary>
        /// <value>The msd y.</value>
        public IOperand MsdY
        {
            get => m_msdY;
        }

        /// <summary>
        /// Gets the distance of moment zero point_ description.
        /// </summary>
        /// <value>The distance of moment zero point_ description.</value>
        public string DistanceOfMomentZeroPoint_Description => string.Format(GeneralRessource.SlabRotation_DistanceOfMomentZeroPoint_Format, Environment.NewLine);

        /// <summary>
        /// Gets or sets the distance of moment zero point x_ value.
        /// </summary>
        /// <value>The distance of moment zero point x_ value.</value>
        public string DistanceOfMomentZeroPointX_Value
        {
            get => Option is null ? "0" : GiveRelevantDecimalPlaces(Option.RsX.get_Value(MainLinearUnit));
            set
            {
                // The distance is parsed and compared in the main linear unit, and left unchanged
                // if the text does not parse.
                if (double.TryParse(value, out double result))
                {
                    if (Option is not null)
                    {
                        if (Option.RsX.get_Value(MainLinearUnit) != result)
                        {
                            Option.RsX.set_Value(MainLinearUnit, result);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets the distance of moment zero point y_ value.
        /// </summary>
        /// <value>The distance of moment zero point y_ value.</value>
        public string DistanceOfMomentZeroPointY_Value
        {
            get => Option is null ? "0" : GiveRelevantDecimalPlaces(Option.RsY.get_Value(MainLinearUnit));
            set
            {
                // The same parsing and no-change rules as the x distance apply here.
                if (Double.TryParse(value, out double result))
                {
                    if (Option is not null)
                    {
                        if (Option.RsY.get_Value(MainLinearUnit) != result)
                        {
                            Option.RsY.set_Value(MainLinearUnit, result);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Gets the rs x.
        /// </summary>
        /// <value>The rs x.</value>
        public IOperand RsX
        {
            get => m_rsX;
        }

        /// <summary>
        /// Gets the rs y.
        /// </summary>
        /// <value>The rs y.</value>
        public IOperand RsY
        {
            get => m_rsY;
        }

        /// <summary>
        /// Gets a value indicating whether this instance is option3 input visible.
        /// </summary>
        /// <value><c>true</c> if this instance is option3 input visible; otherwise, <c>false</c>.</value>
        public bool IsOption3InputVisible
        {
            // This is true only when level 3 is the current item in the list.
            get => 3 == (int)ApproximationLevel_View.CurrentItem;
        }

        /// <summary>
        /// Gets the option3_ hint.
        /// </summary>
        /// <value>The option3_ hint.</value>
        public string Option3_Hint => GeneralRessource.SlabRotation_Option3Hint;

        /// <summary>
        /// Gets or sets the option.
        /// </summary>
        /// <value>The option.</value>
        public SIA262_2013Option Option
        {
            get => m_option;
            set
            {
                // A null option is accepted: the view selection is left where it was, but OnUpdate
                // still runs.
                if (Option != value)
                {
                    m_option = value;

                    if (value != null)
                    {
                        // Moving the current item raises CurrentChanged, which writes the same
                        // level back into the option.
                        this.m_approximationLevelView.MoveCurrentTo ( m_option.ApproximationLevel );
                        OnPropertyChanged ( nameof ( Option ) );
                    }

                    OnUpdate ();
                }
            }
        }

        /// <summary>
        /// Gets or sets whether reinforcement ensures the deformation capacity.
        /// </summary>
        public bool IsReinforcementToEnsureTheDeformationCapacity
        {
            get => Option is null ? false : Option.IsReinforcementToEnsureTheDeformationCapacity;
            set
            {
                if (Option is not null)
                {
                    Option.IsReinforcementToEnsureTheDeformationCapacity = value;
                }
            }
        }

        /// <summary>
        /// Models the property changed.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="PropertyChangedEventArgs"/> instance containing the event data.</param>
        public override void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            switch (e.PropertyName)
            {
                case "IModel":
                case "Options.Current":
                    {
                        // Both a model swap and a change of design code options re-read the
                        // current option. It becomes null if that option is not an
                        // SIA262_2013Option.
                        Option = Position.Options.Current as SIA262_2013Option;
                        break;
                    }

                case "Options.Current.ApproximationLevel":
                    {
                        // Keep the list selection in step with a level changed elsewhere, and
                        // re-evaluate whether the level 3 inputs show.
                        if ( m_option != null )
                        {
                            this.m_approximationLevelView.MoveCurrentTo ( m_option.ApproximationLevel );
                        }
                        OnPropertyChanged ( nameof ( IsOption3InputVisible ) );
                        break;
                    }

                case "Options.Current.Rs":
                    {
                        OnPropertyChanged ( nameof ( DistanceOfMomentZeroPointX_Value ) );
                        OnPropertyChanged ( nameof ( DistanceOfMomentZeroPointY_Value ) );
                        break;
                    }

                case "Options.Current.Msd":
                    {
                        OnPropertyChanged ( nameof ( BendingMomentX_Value ) );
                        OnPropertyChanged ( nameof ( BendingMomentY_Value ) );
                        break;
                    }

                default:
                    break;
            }
        }

        /// <summary>
        /// Called when [measurement unit changed].
        /// </summary>
        /// <param name="propertyName">Name of the property.</param>
        protected override void OnMeasurementUnitChanged(string propertyName)
        {
            switch (propertyName)
            {
                // A unit change alters the displayed numbers, so both the unit label and the
                // values are re-announced.
                case nameof(MainLinearUnit):
                    {
                        OnPropertyChanged(nameof(MainLinearUnit_Value));
                        OnPropertyChanged(nameof(DistanceOfMomentZeroPointX_Value));
                        OnPropertyChanged(nameof(DistanceOfMomentZeroPointY_Value));
                        break;
                    }

                case nameof(LineMomentUnit):
                    {
                        OnPropertyChanged(nameof(LineMomentUnit_Value));
                        OnPropertyChanged(nameof(BendingMomentX_Value));
                        OnPropertyChanged(nameof(BendingMomentY_Value));
                        break;
                    }

                default:
                    break;
            }

            // The base handling runs after this view model's own unit notifications.
            base.OnMeasurementUnitChanged(propertyName);
        }

        /// <summary>
        /// Called when [approximation level current changed].
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        protected void OnApproximationLevelCurrentChanged(object sender, EventArgs e)
        {
            if (Option != null)
            {
                // A selection in the list is written straight into the option. Without an option
                // the selection is not stored.
                Option.ApproximationLevel = (int)ApproximationLevel_View.CurrentItem;
                OnPropertyChanged(nameof(IsOption3InputVisible));
            }
        }
    }
}
