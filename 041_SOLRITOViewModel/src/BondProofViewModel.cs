/*
 * Drives the bond proof panel of a lattice beam: the bond proof type, the deductible load, the
 * girder alignment, the surface roughness and the intermediate rails flag. The constructor builds
 * the option lists from the model's current values and sets the matching indexes. A filtered view
 * over the roughness values hides two of them unless the plus service is enabled. Model
 * notifications rebuild the option list when the design code or the model changes, recompute the
 * deductible load from the slab height and refresh the visibilities tied to the product. The index
 * setters write the chosen enum straight back to the model.
 */
namespace SOLRITO.ViewModel
{
    using System.ComponentModel;
    using System.Windows.Data;
    using System.Windows;
    using SOLRITO.ViewModel.Ressource;
    using SellaVia.Measurement;
    using SOLRITO.Contracts.EnumDictionary;
    using Pririra.Contracts;
    using SOLRITO.Contracts;
    using SOLRITO.Project;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;

    public class BondProofViewModel : ViewModelBase, IViewModel
    {
        #region private fields

        /// <summary>
        /// Position in bondProofOptionList of the model's current bond proof type. The fill method
        /// sets this field directly, without a change notification.
        /// </summary>
        private int bondProofOptionListIndex;
        private int alignmentGirdersIndex;
        private IPlusService plusService;
        private ObservableCollection<ImageTextObjectProvider<EBondProofTypes>> bondProofOptionList = new ObservableCollection<ImageTextObjectProvider<EBondProofTypes>>();
        private ObservableCollection<ImageTextObjectProvider<LatticeGriderOrientation>> alignmentGirders_List = new ObservableCollection<ImageTextObjectProvider<LatticeGriderOrientation>>();
        /// <summary>
        /// Wraps the four roughness values; its View carries the filter and is the object the UI
        /// binds to.
        /// </summary>
        private CollectionViewSource m_SurfaceRoughnessView = new CollectionViewSource();
        #endregion

        #region public constructors

        public BondProofViewModel()
        {
            // In design mode the constructor stops here, so the service subscription, both option
            // lists and the roughness source are left empty or unset.
            if (IsDesignMode)
                return;

            // Subscribe to Free-Plus-Service
            this.plusService = ApplicationServices.GetInstance().GetService(typeof(IPlusService)) as IPlusService;
            if (this.plusService != null)
            {
                // Refreshing the view re-runs SurfaceRoughnessViewFilter against the service's
                // Enabled value whenever IsUnlock or IsActive is reported as changed.
                this.plusService.PropertyChanged += (s, e) =>
                {
                    switch (e.PropertyName)
                    {
                        case nameof(this.plusService.IsUnlock):
                        case nameof(this.plusService.IsActive):
                            this.m_SurfaceRoughnessView.View.Refresh();
                            break;
                    }
                };
            }


            this.fillbondProofOptionList();

            this.fillAlignmentGirdersList();

            // The order here is the display order before filtering.
            this.m_SurfaceRoughnessView.Source = new List<ESurfaceRoughness>()
            {
                ESurfaceRoughness.Lowered,
                ESurfaceRoughness.Standard,
                ESurfaceRoughness.Normal,
                ESurfaceRoughness.Custom
            };

            // The filter is set after Source because a CollectionViewSource only creates its View
            // once a source is assigned.
            this.m_SurfaceRoughnessView.View.Filter = SurfaceRoughnessViewFilter;
        }

        #endregion

        #region BondProofOption

        public string BondProof_Header
        {
            get { return LatticeBeamRessource.BondProof; }
        }

        public string BondProof_Options
        {
            get { return LatticeBeamRessource.BondProofOptions; }
        }

        public ObservableCollection<ImageTextObjectProvider<EBondProofTypes>> BondProofOption_List
        {
            get { return this.bondProofOptionList; }
        }

        /// <summary>
        /// Shown only for the Standard product; ModelPropertyChanged raises this name when
        /// Common.Product changes.
        /// </summary>
        public Visibility BondProofOption_Visibility
        {
            get { return this.Position.Common.Product == EProduct.Standard ? Visibility.Visible : Visibility.Collapsed; }
        }

        public int BondProofOptionList_Index
        {
            get { return bondProofOptionListIndex; }
            set
            {
                // Negative indexes, such as the -1 a selector reports while its list is being
                // cleared, are ignored so the model keeps its type. A valid index copies that
                // option's enum into the model.
                if (value > -1 && value != bondProofOptionListIndex)
                {
                    this.bondProofOptionListIndex = value;
                    this.Position.LatticeBeam.BoundProofType = this.bondProofOptionList[value].Object;
                }
            }
        }

        /// <summary>
        /// Rebuilds the bond proof choices for the current design code. Codes in the first group
        /// get all three types, DIN 1045-1 gets only lattice girders at index 0, and any other code
        /// leaves the list empty and the index untouched. In the three-type case the index moves to
        /// the entry equal to the model's BoundProofType; for example, HdbWithoutLatticeGriders
        /// gives index 2, and a type that is not in the list leaves the previous index.
        /// </summary>
        private void fillbondProofOptionList()
        {
            this.bondProofOptionList.Clear();

            string sDesignCode = this.Position.Common.DesignCode;
            int i;

            switch (sDesignCode)
            {
                case "HDB + DIN 1045-1":
                case "EC2FRA":
                case "EC2ITA":
                case "EC2SWE":
                case "ETASWE":
                case "ETANOR":
                case "EC2D":
                case "EC2A":
                case "ETAD":
                case "ETAA":
                case "ETA":
                case "ETAFR":
                case "ETAIT":
                case "ETANL":
                case "ETAPL":
                case "ETAES":
                    i = 0;
                    break;
                case "DIN 1045-1":
                    {
                        this.bondProofOptionList.Add(ImageTextObjectProviderFactory.create(EBondProofTypes.LatticeGridersOnly));
                        this.bondProofOptionListIndex = 0;
                        return;
                    }
                default:
                    {
                        return;
                    }
            }

            // i runs through 0, 1 and 2, so the list order is lattice girders only, HDB with
            // optional girders, then HDB without girders, and each entry's list index equals its
            // i.
            while (i < 3)
            {
                EBondProofTypes proofType;
                switch (i)
                {
                    case 0:
                        proofType = EBondProofTypes.LatticeGridersOnly;
                        break;
                    case 1:
                        proofType = EBondProofTypes.HdbOptionalLatticeGriders;
                        break;
                    case 2:
                        proofType = EBondProofTypes.HdbWithoutLatticeGriders;
                        break;
                    default: throw new System.ArgumentException("Verbundnachweisart nicht gefunden", "proofType");
                }

                this.bondProofOptionList.Add(ImageTextObjectProviderFactory.create(proofType));

                if (this.Position.LatticeBeam.BoundProofType == proofType)
                    this.bondProofOptionListIndex = i;

                i += 1;
            }
        }

        #endregion

        #region DeductibleLoad Distributedload

        public string DeductibleLoad_Description
        {
            get { return LatticeBeamRessource.DeductibleLoad; }
        }

        public Visibility DeductibleLoad_Visibility
        {
            get { return Visibility.Visible; }
        }

        public bool DeductibleLoad_Enabled
        {
            get { return true; }
        }

        public IVarNameWrapper DeductibleLoad
        {
            get { return VarNameService["BondProof.DeductibleLoad"]; }
        }

        public string DeductibleLoad_Value
        {
            // The load is read in the unit the measurement service currently uses for distributed
            // loads and is written back in that same unit.
            get { return GiveRelevantDecimalPlaces(this.Position.LatticeBeam.get_DeductibleLoad(MeasurementService.DistributedloadUnit)); }
            set
            {
                double d;
                // Unparsable text is ignored and the model keeps its value.
                if (double.TryParse(value, out d))
                {
                    this.Position.LatticeBeam.set_DeductibleLoad(MeasurementService.DistributedloadUnit, d);
                }
            }
        }

        #endregion

        #region Alignment Girders

        public string AlignmentGirders_Description
        {
            get { return LatticeBeamRessource.AlignmentOfTheGirders; }
        }

        public ObservableCollection<ImageTextObjectProvider<LatticeGriderOrientation>> AlignmentGirders_List
        {
            get { return this.alignmentGirders_List; }
        }

        public int AlignmentGirders_Index
        {
            get { return alignmentGirdersIndex; }
            set
            {
                // Same rule as the bond proof index: negative indexes are ignored, and a valid one
                // writes Horizontal or Vertical to the model.
                if (value > -1 && value != alignmentGirdersIndex)

                {
                    this.alignmentGirdersIndex = value;
                    this.Position.LatticeBeam.LatticeGriderOrientation = this.alignmentGirders_List[value].Object;
                }
            }
        }

        public Visibility AlignmentGirders_Visibility
        {
            get { return this.Position.Common.Product == EProduct.Standard ? Visibility.Visible : Visibility.Collapsed; }
        }

        /// <summary>
        /// Entry 0 is Horizontal and entry 1 is Vertical. The index is set to match the model's
        /// orientation, and any other orientation value leaves the previous index.
        /// </summary>
        private void fillAlignmentGirdersList()
        {
            this.AlignmentGirders_List.Clear();
            this.AlignmentGirders_List.Add(new ImageTextObjectProvider<LatticeGriderOrientation>(LatticeBeamRessource.Horizontal, null, LatticeGriderOrientation.Horizontal));
            this.AlignmentGirders_List.Add(new ImageTextObjectProvider<LatticeGriderOrientation>(LatticeBeamRessource.Vertical, null, LatticeGriderOrientation.Vertical));
            switch (this.Position.LatticeBeam.LatticeGriderOrientation)
            {
                case LatticeGriderOrientation.Horizontal:
                    this.alignmentGirdersIndex = 0;
                    break;
                case LatticeGriderOrientation.Vertical:
                    this.alignmentGirdersIndex = 1;
                    break;
            }
        }

        #endregion

        #region SurfaceRoughness

        public Visibility SurfaceRoughness_Visibility
        {
            get
            {
                // Roughness can be chosen only for prefabricated slabs under the listed Eurocode and
                // ETA codes; in every other case it is hidden.
                string sDesignCode = this.Position.Common.DesignCode;

                switch (sDesignCode)
                {
                    case "EC2FRA":
                    case "EC2ITA":
                    case "EC2SWE":
                    case "ETASWE":
                    case "ETANOR":
                    case "EC2D":
                    case "EC2A":
                    case "ETAD":
                    case "ETAA":
                    case "ETA":
                    case "ETAFR":
                    case "ETAIT":
                    case "ETANL":
                    case "ETAPL":
                    case "ETAES":
                        {
                            if (this.Position.Geometry.Slab.SlabType == SlabTyp.PrefabricatedSlab)
                            {

                                return Visibility.Visible;
                            }
                            else
                            {

                                return Visibility.Collapsed;

                            }
                        }

                    default:
                        {
                            return Visibility.Collapsed;
                        }
                }

            }
        }


        public string SurfaceRoughness_Description
        {
            get
            {
                return GeneralRessource.SurfaceRoughness;
            }
        }

        public ICollectionView SurfaceRoughness_View
        {
            get
            {
                return this.m_SurfaceRoughnessView.View;
            }
        }


        public ESurfaceRoughness SurfaceRoughness_Value
        {
            // Reads and writes the model directly; ModelPropertyChanged raises this property when
            // Pririra.SurfaceRoughness changes elsewhere.
            get { return this.Position.Pririra.SurfaceRoughness; }
            set { this.Position.Pririra.SurfaceRoughness = value; }
        }


        #endregion

        #region Intermedia-Rails

        public string IntermediaRails_Description => LatticeBeamRessource.IntermediaRailsAllow;

        public bool IntermediaRails_IsChecked
        {
            get { return this.Position.LatticeBeam.IntermediaRailsAllow; }
            set { this.Position.LatticeBeam.IntermediaRailsAllow = value; }
        }

        /// <summary>
        /// Always collapsed, so the intermediate rails check box is not shown whatever the model
        /// holds.
        /// </summary>
        public Visibility IntermediaRails_Visibility => Visibility.Collapsed;


        #endregion

        #region Units

        public string DistributedloadUnit
        {
            get { return string.Format("[{0}]", MeasurementService.DistributedloadUnit.Symbol); }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Rebuilding both lists creates their entries again under the current language; the
        /// alignment texts are re-read from LatticeBeamRessource.
        /// </summary>
        public override void RefreshLanguage()
        {
            this.fillbondProofOptionList();

            this.fillAlignmentGirdersList();
        }

        public override void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            switch (e.PropertyName)
            {
                // A change of design code or model can change which bond proof types exist, so the
                // option list is rebuilt before OnUpdate.
                case "IModel":
                case "Common.DesignCode":
                    this.fillbondProofOptionList();
                    this.OnUpdate();
                    break;
                // The slab type decides SurfaceRoughness_Visibility, so the view is updated.
                case "Slab.SlabType":
                    this.OnUpdate();
                    break;

                case "Slab.h":
                    // The deductible load follows the slab height as 33.75 times h in metres,
                    // stored in kN/m²; for example, h = 0.20 m gives 6.75 kN/m². This overwrites
                    // any value typed in before.
                    this.Position.LatticeBeam.set_DeductibleLoad(Distributedload.kN_m2, 33.75 * this.Position.Geometry.Slab.h[Linear.m]);
                    this.OnPropertyChanged("DeductibleLoad_Value");
                    break;
                case "Common.Product":
                    this.OnPropertyChanged("BondProofOption_Visibility");
                    this.OnPropertyChanged("AlignmentGirders_Visibility");
                    break;
                case "Pririra.SurfaceRoughness":
                    this.OnPropertyChanged(nameof(this.SurfaceRoughness_Value));
                    break;
            }
        }

        /// <summary>
        /// Standard and Normal always pass; Lowered, Custom and any other value pass only while the
        /// plus service reports Enabled.
        /// </summary>
        private bool SurfaceRoughnessViewFilter(object item)
        {
            ESurfaceRoughness eSurfaceRoughness = (ESurfaceRoughness)item;
            switch (eSurfaceRoughness)
            {
                case ESurfaceRoughness.Standard:
                case ESurfaceRoughness.Normal:
                    {
                        return true;
                    }
                case ESurfaceRoughness.Lowered:
                case ESurfaceRoughness.Custom:
                    {
                        return plusService.Enabled;
                    }
            }
            return plusService.Enabled;
        }

        #endregion

    }
}
