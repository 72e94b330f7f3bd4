/*
 * Binds an anchor configuration page to Position.AnchorConfig: the diameter, the maximum anchor
 * count, the alignment, and the spacings Sa and Sb with their input-mode flags. Every value
 * property reads and writes the model directly, so the view model keeps no copy of its own except
 * the three choice lists built in the constructor. Changes on the model side arrive through
 * OnPropertyChanged, which maps each model property path to the view properties it affects; a
 * whole new model ("IModel") re-announces all of them. Sa and Sb are shown in the main linear unit
 * and are re-announced when that unit changes, while Da is always in millimetres.
 */
using System.Collections.ObjectModel;
using System.Diagnostics;

using SOLRITO.Contracts;
using SOLRITO.Contracts.HDBS;
using SellaVia.Measurement;
using SOLRITO.ViewModel.Ressource;

using ASFrame.WPF.Controls;


namespace SOLRITO.ViewModel
{
    public class AnchorOptionPageViewModel : ViewModelBaseSolritoS
    {
        /// <summary>
        /// Choice list for the diameter; filled once by createAnchorDiameterList.
        /// </summary>
        private ObservableCollection<double> m_daList;
        private ObservableCollection<int> m_maxAnchorCountList;
        /// <summary>
        /// Items for the alignment choice; Alignment_Index relies on their order, Plumb then
        /// Parallel.
        /// </summary>
        private ObservableCollection<ImageTextObjectProvider<EAnchorAlignment>> m_alignmentList;
        #region constructeur

        /// <summary>
        /// The three lists are built here, before any binding reads them; only the alignment list
        /// is rebuilt later, by RefreshLanguage.
        /// </summary>
        public AnchorOptionPageViewModel()
            : base()
        {
            createAnchorDiameterList();
            createMaxAnchorCountList();
            createAlignmentList();
        }
        #endregion

        #region properties

        #region unit properties
        /// <summary>
        /// Bracketed symbol of MainLinearUnit, which falls back to Linear.cm;
        /// OnMeasurementUnitChanged re-announces it.
        /// </summary>
        public string MainLinearUnit_Value
        {
            get { return string.Format("[{0}]", this.MainLinearUnit.Symbol); }
        }

        #endregion

        #region AnchorConfig_Header

        public string AnchorConfig_Header 
        => SOLRITO.ViewModel.Ressource.HDB_SRessource.AnchorConfig;

        #endregion

        #region Da

        /// <summary>
        /// Da is always shown and stored in millimetres, whatever MainLinearUnit is, so this label
        /// does not follow unit changes.
        /// </summary>
        public string DaLinearUnit_Value { [DebuggerStepThrough] get { return string.Format("[{0}]", Linear.mm.Symbol); } }

        public string Da_Description 
        => SOLRITO.ViewModel.Ressource.HDB_SRessource.AnchorDiameter;

        public IVarNameWrapper Da { [DebuggerStepThrough] get { return VarNameService[HDBSVarName.Da]; } }

        public ObservableCollection<double> Da_List
        {
            [DebuggerStepThrough]
            get { return m_daList; }
            set
            {
                if (value != m_daList)
                {
                    m_daList = value;
                    firePropertyChanged("Da_List");
                }
            }
        }

        /// <summary>
        /// Reads and writes the diameter in millimetres straight on the model, so Position must be
        /// set; the equality check stops a repeated value from raising a notification.
        /// </summary>
        public double Da_Value
        {
            [DebuggerStepThrough]
            get { return Position.AnchorConfig.Da[Linear.mm]; }
            set
            {
                if (value != Da_Value)
                {
                    Position.AnchorConfig.Da[Linear.mm] = value;
                    firePropertyChanged("Da_Value");
                }
            }
        }
        #endregion

        #region MaxAnchorCount

        public string MaxAnchorCount_Description 
        => SOLRITO.ViewModel.Ressource.HDB_SRessource.MaxAnchorPerElement;

        public ObservableCollection<int> MaxAnchorCount_List
        {
            [DebuggerStepThrough]
            get { return m_maxAnchorCountList; }
            set
            {
                if (value != m_maxAnchorCountList)
                {
                    m_maxAnchorCountList = value;
                    firePropertyChanged("MaxAnchorCount_List");
                }
            }
        }

        /// <summary>
        /// Writes the count to the model; setDefaultMaxAnchorCount also goes through this setter,
        /// so defaults raise the same notification as user input.
        /// </summary>
        public int MaxAnchorCount_Value
        {
            [DebuggerStepThrough]
            get { return Position.AnchorConfig.MaxAnchorCount; }
            set
            {
                if (value != MaxAnchorCount_Value)
                {
                    Position.AnchorConfig.MaxAnchorCount = value;
                    firePropertyChanged("MaxAnchorCount_Value");
                }
            }
        }

        #endregion

        #region Alignement

        public string Alignment_Description 
        => SOLRITO.ViewModel.Ressource.HDB_SRessource.AnchorAlignment;

        public ObservableCollection<ImageTextObjectProvider<EAnchorAlignment>> Alignment_List
        {
            [DebuggerStepThrough]
            get { return m_alignmentList; }
            set
            {
                if (value != m_alignmentList)
                {
                    m_alignmentList = value;
                    firePropertyChanged("Alignment_List");
                }
            }
        }

        /// <summary>
        /// Maps the model alignment to a position in Alignment_List: Parallel gives 1, and every
        /// other value, or a missing Position, gives 0, which matches the Plumb-then-Parallel order
        /// from createAlignmentList. For example, Parallel reads as 1, and writing 0 stores the
        /// Object of the first item.
        /// </summary>
        public int Alignment_Index
        {
            [DebuggerStepThrough]
            get
            {
                if (Position != null)
                {
                    EAnchorAlignment alignment = Position.AnchorConfig.Alignment;

                    if (EAnchorAlignment.Parallel != alignment)
                        return 0;

                    return 1;
                }

                return 0;
            }
            set
            {
                // Writes only when isValidIndex accepts the index against the current list count;
                // otherwise nothing changes and nothing is announced.
                if (isValidIndex(value, m_alignmentList.Count))
                {
                    Position.AnchorConfig.Alignment = Alignment_List[value].Object;
                    firePropertyChanged("Alignment_Index");
                }
            }
        }

        #endregion

        #region Sa

        public string Sa_Description
        {
            get { return SOLRITO.ViewModel.Ressource.HDB_SRessource.AnchorDistanceX; }
        }

        public IVarNameWrapper Sa { [DebuggerStepThrough] get { return VarNameService[HDBSVarName.Sa]; } }

        /// <summary>
        /// Sa's input mode is held as flag bits in InputOptions; this reports whether AutoA is set.
        /// </summary>
        public bool IsOptionAutoSa_Value
        {
            [DebuggerStepThrough]
            get
            {
                EAnchorInputOption knownInputOption = Position.AnchorConfig.InputOptions;
                return ((EAnchorInputOption.AutoA == (knownInputOption & EAnchorInputOption.AutoA)));
            }
            set
            {
                if (value != IsOptionAutoSa_Value)
                {
                    var anchorInputOption = Position.AnchorConfig.InputOptions;
                    // Toggles AutoA and always clears InputA, so the two Sa modes are never set
                    // together. Example: with only InputA set, turning Auto on gives (InputA ^
                    // AutoA) & ~InputA = AutoA; turning it off from AutoA gives 0, which leaves
                    // neither mode set. Only this property is announced here; the sibling flag is
                    // refreshed by the AnchorConfig.InputOptions case of OnPropertyChanged.
                    Position.AnchorConfig.InputOptions = (anchorInputOption ^ EAnchorInputOption.AutoA) & ~EAnchorInputOption.InputA;
                    firePropertyChanged("IsOptionAutoSa_Value");
                }
            }
        }

        public string IsOptionAutoSa_Description 
        => SOLRITO.ViewModel.Ressource.HDB_SRessource.Auto;

        public bool IsOptionInputSa_Value
        {
            [DebuggerStepThrough]
            get
            {
                EAnchorInputOption knownInputOption = Position.AnchorConfig.InputOptions;
                return ((EAnchorInputOption.InputA == (knownInputOption & EAnchorInputOption.InputA)));
            }
            set
            {
                if (value != IsOptionInputSa_Value)
                {
                    var anchorInputOption = Position.AnchorConfig.InputOptions;
                    // Mirror of the Auto setter: toggles InputA and clears AutoA.
                    Position.AnchorConfig.InputOptions = (anchorInputOption ^ EAnchorInputOption.InputA) & ~EAnchorInputOption.AutoA;
                    firePropertyChanged("IsOptionInputSa_Value");
                }
            }
        }

        /// <summary>
        /// Sa is read and written in MainLinearUnit and shown with the default ToString formatting.
        /// </summary>
        public string Sa_Value
        {
            get { return Position.AnchorConfig.Sa[MainLinearUnit].ToString(); }
            set
            {
                double valueDouble = 0;

                // Text that does not parse is dropped without a message, and TryParse follows the
                // current culture. The comparison is on text, so "2.50" against a shown "2.5"
                // still writes, while retyping exactly the shown text does not.
                if (double.TryParse(value, out valueDouble) && value != Sa_Value)
                {
                    Position.AnchorConfig.Sa[MainLinearUnit] = valueDouble;
                    firePropertyChanged("Sa_Value");
                }
            }
        }
        #endregion

        #region Sb

        public string Sb_Description
        {
            get{return SOLRITO.ViewModel.Ressource.HDB_SRessource.AnchorDistanceY;}
        }

        public IVarNameWrapper Sb { [DebuggerStepThrough] get { return VarNameService[HDBSVarName.Sb]; } }

        public bool IsOptionAutoSb_Value
        {
            [DebuggerStepThrough]
            get
            {
                EAnchorInputOption knownInputOption = Position.AnchorConfig.InputOptions;
                return ((EAnchorInputOption.AutoB == (knownInputOption & EAnchorInputOption.AutoB)));
            }
            set
            {
                if (value != IsOptionAutoSb_Value)
                {
                    var anchorInputOption = Position.AnchorConfig.InputOptions;
                    // Sb has three modes that exclude each other: this toggles AutoB and clears
                    // InputB and BLikeA. Turning Auto on therefore leaves only AutoB of the three,
                    // and turning it off leaves none of them set.
                    Position.AnchorConfig.InputOptions = ((anchorInputOption ^ EAnchorInputOption.AutoB) 
                                        & ~EAnchorInputOption.InputB) 
                                        & ~EAnchorInputOption.BLikeA;
                                                         
                    firePropertyChanged("IsOptionAutoSb_Value");
                }
            }
        }

        public string IsOptionAutoSb_Description 
        => SOLRITO.ViewModel.Ressource.HDB_SRessource.Auto;

        public bool IsOptionSbLikeSa_Value
        {
            [DebuggerStepThrough]
            get
            {
                EAnchorInputOption knownInputOption = Position.AnchorConfig.InputOptions;
                return ((EAnchorInputOption.BLikeA == (knownInputOption & EAnchorInputOption.BLikeA)));
            }
            set
            {
                if (value != IsOptionSbLikeSa_Value)
                {
                    var anchorInputOption = Position.AnchorConfig.InputOptions;
                    // Same pattern for the like-Sa mode: toggle BLikeA, clear AutoB and InputB.
                    Position.AnchorConfig.InputOptions = ((anchorInputOption ^ EAnchorInputOption.BLikeA) 
                                          & ~EAnchorInputOption.AutoB) 
                                          & ~EAnchorInputOption.InputB;
                    firePropertyChanged("IsOptionSbLikeSa_Value");
                }
            }
        }

        /// <summary>
        /// Formats the LikeSa resource text with Sa's variable name followed by its index, so the
        /// label follows what VarNameService returns for Sa.
        /// </summary>
        public string IsOptionSbLikeSa_Description
        {
            [DebuggerStepThrough]
            get 
            {
                var saVarName = VarNameService[HDBSVarName.Sa];
                return string.Format(SOLRITO.ViewModel.Ressource.HDB_SRessource.LikeSa, 
                    saVarName.Name+saVarName.Index);
            }
        }

        public bool IsOptionInputSb_Value
        {
            [DebuggerStepThrough] 
            get
            {
                EAnchorInputOption knownInputOption = Position.AnchorConfig.InputOptions;
                return ((EAnchorInputOption.InputB == (knownInputOption & EAnchorInputOption.InputB)));
            }
            set
            {
                if (value != IsOptionInputSb_Value)
                {
                    var anchorInputOption = Position.AnchorConfig.InputOptions;
                    // Toggle InputB and clear the other two Sb modes.
                    Position.AnchorConfig.InputOptions = ((anchorInputOption ^ EAnchorInputOption.InputB) 
                                         & ~EAnchorInputOption.AutoB) 
                                         & ~EAnchorInputOption.BLikeA;
                    firePropertyChanged("IsOptionInputSb_Value");
                }
            }
        }

        public string Sb_Value
        {
            get { return Position.AnchorConfig.Sb[MainLinearUnit].ToString(); }
            set
            {
                double valueDouble = 0;
                // Same parsing and text-comparison rule as Sa_Value.
                if (double.TryParse(value, out valueDouble) && value != Sb_Value)
                {
                    Position.AnchorConfig.Sb[MainLinearUnit] = valueDouble;
                    firePropertyChanged("Sb_Value");
                }
            }
        }

        #endregion

        /// <summary>
        /// Unit used for Sa and Sb; falls back to centimetres when no measurement service is
        /// present.
        /// </summary>
        protected MeasurementUnit<Linear> MainLinearUnit
        {
            get
            {
                if (MeasurementService != null)
                    return MeasurementService.MainLinearUnit;

                return Linear.cm;
            }
        }
        #endregion properties

        #region Events

        /// <summary>
        /// Refreshes the unit-dependent values only for a MainLinearUnit change and only when a
        /// Position exists, because the Sa and Sb getters dereference it.
        /// </summary>
        protected override void OnMeasurementUnitChanged(string propertyName)
        {
            // IsEnabled is set to true while the notifications run and is then restored to its
            // previous value, so the refresh leaves the page's enabled state as it was.
            var flag = IsEnabled;
            IsEnabled = true;

            if (string.Equals(propertyName, "MainLinearUnit") && Position != null)
            {
                firePropertyChanged("MainLinearUnit_Value");
                firePropertyChanged("Sa_Value");
                firePropertyChanged("Sb_Value");
            }

            IsEnabled = flag;
        }

        #endregion

        #region RefreshLanguage

        public override void RefreshLanguage()
        {
            // The alignment items are recreated with new items from
            // ImageTextObjectProviderFactory; the other two lists hold plain numbers and are kept.
            createAlignmentList();

            firePropertyChanged("AnchorConfig_Header");
            firePropertyChanged("Da_Description");

            firePropertyChanged("Sa_Description");
            firePropertyChanged("IsOptionAutoSa_Description");

            firePropertyChanged("Sb_Description");
            firePropertyChanged("IsOptionAutoSb_Description");
            firePropertyChanged("IsOptionSbLikeSa_Description");
        }
 
        #endregion

        #region PositionChanged
        /// <summary>
        /// Routes model change notifications, keyed by property path, to the view properties that
        /// depend on them; paths not listed are ignored.
        /// </summary>
        protected override void OnPropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            string property = e.PropertyName;
            switch (property)
            {
                // A new model: every value-bound property is re-announced, while descriptions and
                // lists stay as they are.
                case "IModel":
                    firePropertyChanged("Da_Value");

                    firePropertyChanged("MaxAnchorCount_Value");

                    firePropertyChanged("IsOptionAutoSa_Value");
                    firePropertyChanged("IsOptionInputSa_Value");
                    firePropertyChanged("Sa_Value");

                    firePropertyChanged("IsOptionAutoSb_Value");
                    firePropertyChanged("IsOptionSbLikeSa_Value");
                    firePropertyChanged("IsOptionInputSb_Value");
                    firePropertyChanged("Sb_Value");

                    firePropertyChanged("Alignment_Index");
                    break;
                #region Common line

                // A change of design code or unit case overwrites MaxAnchorCount with the default
                // for that code, replacing any count chosen by hand.
                case "Common.DesignCode":
                case "Common.UnitCase":
                    setDefaultMaxAnchorCount();
                    break;
                #endregion
                #region AnchorConfig
                case "AnchorConfig.Alignment":
                    firePropertyChanged("Alignment_Index");
                    break;
                case "AnchorConfig.Da":
                    firePropertyChanged("Da_Value");
                    break;
                case "AnchorConfig.MaxAnchorCount":
                    firePropertyChanged("MaxAnchorCount_Value");
                    break;
                case "AnchorConfig.Sa":
                    firePropertyChanged("Sa_Value");
                    break;
                case "AnchorConfig.Sb":
                    firePropertyChanged("Sb_Value");
                    break;
                // One InputOptions change can flip several flags, so all five mode properties are
                // re-announced.
                case "AnchorConfig.InputOptions":
                    firePropertyChanged("IsOptionAutoSa_Value");
                    firePropertyChanged("IsOptionInputSa_Value");

                    firePropertyChanged("IsOptionAutoSb_Value");
                    firePropertyChanged("IsOptionSbLikeSa_Value");
                    firePropertyChanged("IsOptionInputSb_Value");
                    break;
                #endregion
            }
        }

        /// <summary>
        /// Picks 3 when the design code is exactly "ETAD" or contains "EC2", and 6 otherwise; both
        /// values are in MaxAnchorCount_List. Needs a Position with a non-null DesignCode.
        /// </summary>
        protected void setDefaultMaxAnchorCount()
        {
            if (string.Equals(Position.Common.DesignCode, "ETAD") || Position.Common.DesignCode.Contains("EC2"))
                MaxAnchorCount_Value = 3;
            else
                MaxAnchorCount_Value = 6;
        }

        /// <summary>
        /// Builds NaN, 12, 14, 16, 20, 25: NaN first, then the even values from 12 to 20 with 18
        /// skipped, then 25.
        /// </summary>
        private void createAnchorDiameterList()
        {
            var daList = new ObservableCollection<double>();

            daList.Add(double.NaN);

            for (int d = 12; d <= 20; d += 2)
            {
                if (d == 18)
                    continue;

                daList.Add(d);
            }
            daList.Add(25);

            Da_List = daList;
        }

        /// <summary>
        /// Counts from 2 to 10 inclusive, nine entries.
        /// </summary>
        private void createMaxAnchorCountList()
        {
            var maxAnchorCountList = new ObservableCollection<int>();

            for (int i = 2; i <= 10; i++)
            {
                maxAnchorCountList.Add(i);
            }

            MaxAnchorCount_List = maxAnchorCountList;
        }

        /// <summary>
        /// Order matters: index 0 is Plumb and index 1 is Parallel, which Alignment_Index assumes
        /// when reading and when writing.
        /// </summary>
        private void createAlignmentList()
        {
            var alignementList = new ObservableCollection<ImageTextObjectProvider<EAnchorAlignment>>();

            alignementList.Add(ImageTextObjectProviderFactory.create(EAnchorAlignment.Plumb));
            alignementList.Add(ImageTextObjectProviderFactory.create(EAnchorAlignment.Parallel));

            Alignment_List = alignementList;
        }

        #endregion
    }
}
