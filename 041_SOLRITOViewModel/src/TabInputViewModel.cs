/*
 * Drives the tab control of the input page. It keeps the selected tab as an ETabControlPages value
 * and decides which optional tabs (steel shear head, dynamic loads, bond proof) are visible from
 * the design code, slab type, arrangement, product and HDB-S flag. It tells the view controller
 * which workplace belongs to the selected tab. The list of selectable tabs is rebuilt on demand: a
 * fixed list for HDB-S, otherwise one built from the visibility fields. Every selection change is
 * checked against that list, model notifications recompute the affected visibilities, and a
 * selected tab that disappears falls back to another tab.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Linq;

using SellaVia.Common;
using SOLRITO.Contracts;
using EnumDictionary = SOLRITO.Contracts.EnumDictionary;
using SOLRITO.ViewModel.Ressource;
using System.Windows;


namespace SOLRITO.ViewModel
{
    /// <summary>
    /// Page indices for the TabControl shown on the
    /// Input Page.
    /// </summary>
    public class TabInputViewModel : ViewModelBase
    {
        /// <summary>
        /// Values run from GeneralInput = 0 to BondProofInput = 9 in declaration order and are used
        /// directly as the tab control's selected index. Inserting or reordering members changes
        /// which tab each index selects.
        /// </summary>
        public enum ETabControlPages
        {
            GeneralInput,
            GeometryInput,
            GeometryInputHdbS,
            SteelShearHead,
            MaterialInput,
            MaterialInputHdbS,
            StaticLoadsInput,
            StaticLoadsInputHdbS,
            DynamicLoadsInput,
            BondProofInput,
        }

        /// <summary>
        /// Selected page, starting at GeneralInput, the enum's zero value. Code inside this class
        /// compares and sometimes writes this field directly, while outside changes go through
        /// TabControlSelectedIndex.
        /// </summary>
        private ETabControlPages tabControlSelectedIndex;

        /// <summary>
        /// The view controller seen as an IWorkPlace. SetWorkPlace writes the workplace name of the
        /// selected tab to it.
        /// </summary>
        private IWorkPlace workPlaceManager;
        /// <summary>
        /// getIndicesHdb reads these backing fields rather than the properties to decide which
        /// optional tabs are selectable.
        /// </summary>
        private Visibility steelShearHeadVisibility;
        private Visibility dynamicTabItemVisibility;
        private Visibility bondProofTabItemVisibility;
        #region .ctor

        /// <summary>
        /// The visibilities are computed once here. Until a model notification arrives, they
        /// reflect the position present at construction.
        /// </summary>
        public TabInputViewModel()
        {
            workPlaceManager = this.ViewController;
            setDesignCode();
        }
        #endregion
        #region Properties

        public string[] ItemHeader
        {
            get
            {
                return new string[]
                {
                    GeneralRessource.General,
                    GeneralRessource.Geometry,
                    SteelShearHeadRessource.SteelShearHead,
                    MaterialRessource.Material,
                    LoadRessource.StaticLoads,
                    LoadRessource.DynamicLoads,
                    LatticeBeamRessource.BondProof
                };
            }
        }

        public bool IsHDBS_Value
        {
            [DebuggerStepThrough]
            get { return this.Position.IsHDBS; }
        }

        /// <summary>
        /// The setter raises a change only when the value differs, so reassigning the same
        /// visibility raises nothing.
        /// </summary>
        public Visibility DynamicTabItemVisibility
        {
            get { return dynamicTabItemVisibility; }
            set
            {
                if (dynamicTabItemVisibility != value)
                {
                    dynamicTabItemVisibility = value;
                    this.OnPropertyChanged("DynamicTabItemVisibility");
                }
            }
        }


        public Visibility BondProofTabItemVisibility
        {
            get { return bondProofTabItemVisibility; }
            set
            {
                if (bondProofTabItemVisibility != value)
                {
                    bondProofTabItemVisibility = value;
                    this.OnPropertyChanged("BondProofTabItemVisibility");
                }
            }
        }

        public Visibility SteelShearHeadVisibility
        {
            get { return steelShearHeadVisibility; }
            set
            {
                if (steelShearHeadVisibility != value)
                {
                    steelShearHeadVisibility = value;
                    this.OnPropertyChanged("SteelShearHeadVisibility");
                }
            }
        }

        /// <summary>
        ///The value for the selected index must be a value that 
        /// can be handeld with the current view
        /// </summary>
        public int TabControlSelectedIndex
        {
            get
            {
                return (int)this.tabControlSelectedIndex;
            }
            set
            {
                // A value is taken only if it differs from the current page and appears in
                // getCurrentTabIncides; anything else is dropped silently, with no notification.
                // For example, with HDB-S on, 1 (GeometryInput) is refused because that list holds
                // GeometryInputHdbS (2) instead. The workplace is updated before the change is
                // raised, so listeners already find the matching workplace.
                if(value != (int)this.tabControlSelectedIndex &&
                    getCurrentTabIncides().Contains((ETabControlPages)value))
                {
                    this.tabControlSelectedIndex = (ETabControlPages)value;
                    this.SetWorkPlace();
                    this.OnPropertyChanged("TabControlSelectedIndex");
                }
            } 
        }
        #endregion
        #region Method

        /// <summary>
        /// Recomputes all three optional tab visibilities in this order. Each call may move the
        /// selection off a tab it hides, and later calls see the fields written by earlier ones.
        /// </summary>
        private void setDesignCode()
        {
            SetDynamicTabItemVisibility();
            SetBondProofTabItemVisibility();
            SetSteelShearHeadVisibility();
        }

        /// <summary>
        /// Shows the steel shear head tab under the four SIA 262 codes for arrangements Art7 and
        /// Art9 when HDB-S is off, and under ETAD for the DURA steel shear head arrangement. Every
        /// other combination collapses the tab and moves a selection that is on it to
        /// GeometryInput.
        /// </summary>
        private void SetSteelShearHeadVisibility()
        {

            switch (Position.Common.DesignCode)
            {
                // Although default is written first, it still catches only codes not listed below.
                default:
                    this.SteelShearHeadVisibility = Visibility.Collapsed;
                    if (this.tabControlSelectedIndex == ETabControlPages.SteelShearHead)
                        this.TabControlSelectedIndex = (int)ETabControlPages.GeometryInput;
                    return;

                case "SIA 262":
                case "SIA 262 03":
                case "SIA 262:2013":
                case "SIA 262:2013 03":
                    if (Position.Arrangement.Art == EnumDictionary.HDBArt.Art7 || Position.Arrangement.Art == EnumDictionary.HDBArt.Art9)
                    {
                        if (this.IsHDBS_Value == false)
                        {
                            this.SteelShearHeadVisibility = Visibility.Visible;                            
                        }//Not suppored for HDB-S, but if not visible , not needed either.
                        else
                        {
                            this.SteelShearHeadVisibility = Visibility.Collapsed;
                            if (this.tabControlSelectedIndex == ETabControlPages.SteelShearHead)
                                this.TabControlSelectedIndex = (int)ETabControlPages.GeometryInput;
                        }
                    }
                    else
                    {
                        this.SteelShearHeadVisibility = Visibility.Collapsed;
                        if (this.tabControlSelectedIndex == ETabControlPages.SteelShearHead)
                            this.TabControlSelectedIndex = (int)ETabControlPages.GeometryInput;
                    }
                    return;

                case "ETAD":
                    // Under ETAD only the DURA steel shear head arrangement shows the steel shear head tab.
                    if (Position.Arrangement.Art == EnumDictionary.HDBArt.DURASteelShearHead)
                    {
                        this.SteelShearHeadVisibility = Visibility.Visible;
                    }
                    else
                    {
                        this.SteelShearHeadVisibility = Visibility.Collapsed;
                        if (this.tabControlSelectedIndex == ETabControlPages.SteelShearHead)
                            this.TabControlSelectedIndex = (int)ETabControlPages.GeometryInput;
                    }
                    return;
            }
        }

        /// <summary>
        /// Sets the visibility of the dynamic loads tab item.
        /// </summary>
        private void SetDynamicTabItemVisibility()
        {
            // Dynamic loads need the BauteilAuswertung product, HDB rather than HDB-S, and a
            // slab other than a prefabricated slab; otherwise the tab is hidden and selection
            // falls back to static loads.
            switch (Position.Common.DesignCode)
            {
                #region DIN

                // In this group the dynamic tab is shown only for a bottom plate, cast-in-situ
                // slab or single foundation with product HDB and HDB-S off. ETAD also hides it for
                // the DURA steel shear head arrangement, the case where
                // SetSteelShearHeadVisibility shows that tab instead.
                case "HDB + DIN 1045-1":
                case "ÖNorm97":
                case "ETA":
                case "ETAD":
                    // A slab type outside the four handled cases matches no label and leaves
                    // DynamicTabItemVisibility as it was.
                    switch (Position.Geometry.Slab.SlabType)
                    {
                        case EnumDictionary.SlabTyp.BottomPlate:
                        case EnumDictionary.SlabTyp.CastInSituSlab:
                        case EnumDictionary.SlabTyp.SingleFoundation:

                            if (this.IsHDBS_Value == false && Position.Common.Product == EProduct.HDB)
                            {
                                if (Position.Common.DesignCode.Equals("ETAD"))
                                {
                                    // Under ETAD the DURA steel shear head arrangement has a steel shear head
                                    // tab instead of a dynamic loads tab.
                                    this.DynamicTabItemVisibility = Position.Arrangement.Art.Equals(EnumDictionary.HDBArt.DURASteelShearHead) ? Visibility.Collapsed : Visibility.Visible;
                                    if (DynamicTabItemVisibility == Visibility.Collapsed && tabControlSelectedIndex == ETabControlPages.DynamicLoadsInput)
                                        TabControlSelectedIndex = (int)ETabControlPages.StaticLoadsInput;
                                }
                                else
                                {
                                    this.DynamicTabItemVisibility = Visibility.Visible;
                                }
                            }
                            else
                            {
                                // Reached when HDB-S is on or the product is not HDB. With HDB-S
                                // on, the setter refuses the StaticLoadsInput fallback because the
                                // HDB-S list holds StaticLoadsInputHdbS instead. The IsHDBS and
                                // IModel handlers then call validateActiveTab, which resets such a
                                // selection to GeneralInput.
                                DynamicTabItemVisibility = Visibility.Collapsed;
                                if (tabControlSelectedIndex == ETabControlPages.DynamicLoadsInput)
                                    TabControlSelectedIndex = (int)ETabControlPages.StaticLoadsInput;
                            }
                            break;

                        case EnumDictionary.SlabTyp.PrefabricatedSlab:
                            #region no dynamic
                            this.DynamicTabItemVisibility = Visibility.Collapsed;
                            if (tabControlSelectedIndex == ETabControlPages.DynamicLoadsInput)
                                TabControlSelectedIndex = (int)ETabControlPages.StaticLoadsInput;
                            break;
                            #endregion
                    }
                    break;
                #endregion

                #region SIA
                // Same rules as the DIN group, except that under "SIA 262:2013 03" arrangements
                // Art7 and Art9 hide the dynamic tab. These are the same arrangements for which
                // SetSteelShearHeadVisibility can show the steel shear head tab. The other SIA 262
                // codes are not listed here and fall to default.
                case "ETANOR":
                case "ETASWE":
                case "ETAFR":
                case "ETAIT":
                case "SIA 262:2013 03":
                case "ETANL":
                case "ETAPL":
                case "ETAES":

                case "ETAA":
                    switch (Position.Geometry.Slab.SlabType)
                    {
                        case EnumDictionary.SlabTyp.BottomPlate:
                        case EnumDictionary.SlabTyp.CastInSituSlab:
                        case EnumDictionary.SlabTyp.SingleFoundation:

                            if (this.IsHDBS_Value == false && Position.Common.Product == EProduct.HDB)
                            {
                                if (Position.Common.DesignCode.Equals("SIA 262:2013 03"))
                                {
                                    this.DynamicTabItemVisibility = ((!Position.Arrangement.Art.Equals(EnumDictionary.HDBArt.Art7)) && (!Position.Arrangement.Art.Equals(EnumDictionary.HDBArt.Art9))) ? Visibility.Visible : Visibility.Collapsed;
                                    if (DynamicTabItemVisibility == Visibility.Collapsed && tabControlSelectedIndex == ETabControlPages.DynamicLoadsInput)
                                        TabControlSelectedIndex = (int)ETabControlPages.StaticLoadsInput;
                                }
                                else        //checks for all but SIA 262:2013 03
                                {
                                    this.DynamicTabItemVisibility = Visibility.Visible;
                                }
                            }
                            else
                            {
                                DynamicTabItemVisibility = Visibility.Collapsed;
                                if (tabControlSelectedIndex == ETabControlPages.DynamicLoadsInput)
                                    TabControlSelectedIndex = (int)ETabControlPages.StaticLoadsInput;

                            }
                            break;

                        case EnumDictionary.SlabTyp.PrefabricatedSlab:
                            #region no dynamic
                            this.DynamicTabItemVisibility = Visibility.Collapsed;
                            if (tabControlSelectedIndex == ETabControlPages.DynamicLoadsInput)
                                TabControlSelectedIndex = (int)ETabControlPages.StaticLoadsInput;
                            break;
                            #endregion
                    }
                    break;
                #endregion


                // Any code in neither group has no dynamic loads tab, and a selection on it moves
                // to StaticLoadsInput.
                default:
                    #region no dynamic
                    this.DynamicTabItemVisibility = Visibility.Collapsed;
                    if (tabControlSelectedIndex == ETabControlPages.DynamicLoadsInput)
                        TabControlSelectedIndex = (int)ETabControlPages.StaticLoadsInput;
                    break;
                #endregion
            }
        }

        /// <summary>
        /// Shows the bond proof tab for the listed codes only when the slab is prefabricated and
        /// HDB-S is off; every other case collapses it.
        /// </summary>
        private void SetBondProofTabItemVisibility()
        {
            switch (Position.Common.DesignCode)
            {
                case "HDB + DIN 1045-1":
                case "DIN 1045-1":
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
                    // Bond proof applies only to prefabricated slabs and only to HDB.
                    if (Position.Geometry.Slab.SlabType == EnumDictionary.SlabTyp.PrefabricatedSlab && this.IsHDBS_Value == false)
                        this.BondProofTabItemVisibility = Visibility.Visible;
                    else
                        this.BondProofTabItemVisibility = Visibility.Collapsed;
                    break;



                default:
                    this.BondProofTabItemVisibility = Visibility.Collapsed;
                    break;
            }
            // The fallback sits after the switch, so it covers both ways of collapsing the tab.
            if (BondProofTabItemVisibility == Visibility.Collapsed && tabControlSelectedIndex == ETabControlPages.BondProofInput)
                TabControlSelectedIndex = (int)ETabControlPages.StaticLoadsInput;
        }



        /// <summary>
        /// Sets the current workplace for the ViewController
        /// corresponding to the TabControlSelectedIndex property.
        /// </summary>
        private void SetWorkPlace()
        {
            // Maps the selected page to a workplace name; SteelShearHead uses
            // "SteelShearHeadControl". The three HDB-S pages and BondProofInput have no case, so
            // selecting them leaves the current workplace unchanged.
            switch ((ETabControlPages)this.TabControlSelectedIndex)
            {
                case ETabControlPages.GeneralInput:
                    this.workPlaceManager.WorkPlace = "GeneralInput";
                    break;

                case ETabControlPages.GeometryInput:
                    this.workPlaceManager.WorkPlace = "GeometryInput";
                    break;

                case ETabControlPages.SteelShearHead:
                    this.workPlaceManager.WorkPlace = "SteelShearHeadControl";
                    break;

                case ETabControlPages.MaterialInput:
                    this.workPlaceManager.WorkPlace = "MaterialInput";
                    break;

                case ETabControlPages.StaticLoadsInput:
                    this.workPlaceManager.WorkPlace = "StaticLoadsInput";
                    break;

                case ETabControlPages.DynamicLoadsInput:
                    this.workPlaceManager.WorkPlace = "DynamicLoadsInput";
                    break;
            }
        }

        #endregion

        /// <summary>
        /// Focusing an input field switches to the tab that owns it, matched by the property name
        /// prefix, when the current tab list offers that tab; other names keep the current tab.
        /// </summary>
        public override void OnFocusChanged(ref object sender, string propertyName)
        {
            // Prefixes are tested in order: StaticLoad, DynamicLoads, then Slab or Column. A name
            // with none of them keeps tabIndex at the current page, which the check below treats
            // as no change.
            ETabControlPages tabIndex = this.tabControlSelectedIndex;
            
            if (propertyName.StartsWith("StaticLoad"))
            {
                tabIndex = ETabControlPages.StaticLoadsInput;
            }
            else if (propertyName.StartsWith("DynamicLoads"))
                tabIndex = ETabControlPages.DynamicLoadsInput;
            else if (
                propertyName.StartsWith("Slab") ||
                propertyName.StartsWith("Column"))
            {
                tabIndex = ETabControlPages.GeometryInput;
            }

            // A target tab not in the current tab list (HDB-S, hidden dynamic tab) keeps the current tab.
            if (!tabIndex.Equals(this.tabControlSelectedIndex) && getCurrentTabIncides().Contains(tabIndex))
            {
                // Writes the field directly instead of going through the TabControlSelectedIndex
                // setter, but performs the same steps in the same order: workplace first, then the
                // change notification.
                this.tabControlSelectedIndex = tabIndex;
                this.SetWorkPlace();
                this.OnPropertyChanged("TabControlSelectedIndex");
            }

        }

        /// <summary>
        /// Slab type and arrangement changes recompute only the visibilities whose rules read them:
        /// slab type feeds the dynamic and bond proof tabs, and arrangement feeds the steel shear
        /// head and dynamic tabs. A new model or a toggled HDB-S flag recomputes all three and then
        /// calls validateActiveTab, because the tab list itself may have switched between the HDB
        /// and HDB-S lists.
        /// </summary>
        public override void ModelPropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            switch (e.PropertyName)
            {
                case "IModel":
                    // IsHDBS_Value reads Position, which a new model replaces, so its binding is
                    // told to re-read.
                    this.OnPropertyChanged("IsHDBS_Value");
                    setDesignCode();
                    validateActiveTab();
                    break;

                case "IsHDBS":
                    OnPropertyChanged("IsHDBS_Value");
                    SetDynamicTabItemVisibility();
                    SetBondProofTabItemVisibility();
                    SetSteelShearHeadVisibility();
                    validateActiveTab();
                    
                    break;

                case "Common.DesignCode":
                    setDesignCode();
                    break;

                case "Slab.SlabType":
                    SetDynamicTabItemVisibility();
                    SetBondProofTabItemVisibility();
                    break;

                case "Arrangement.Art":
                    this.SetSteelShearHeadVisibility();
                    SetDynamicTabItemVisibility();
                    break;

                case "ViewController.Clear":
                    // Clearing the view controller returns to the first page through the setter,
                    // which also updates the workplace. If GeneralInput is already selected,
                    // nothing is raised.
                    this.TabControlSelectedIndex = (int)ETabControlPages.GeneralInput;
                    break;

                case "Common.Product":
                    SetDynamicTabItemVisibility();
                    SetBondProofTabItemVisibility();
                    break;
            }
        }

        /// <summary>
        /// Builds the HDB tab order: general, geometry, optional steel shear head, material, static
        /// loads, then optional dynamic loads and bond proof. hasPreviouseTab and hasNextTab step
        /// through positions in this list, not through enum values. For example, with only the
        /// dynamic tab visible, the list is [0, 1, 4, 6, 8].
        /// </summary>
        private List<ETabControlPages> getIndicesHdb()
        {
            List<ETabControlPages> indices = new List<ETabControlPages>();
            indices.Add(ETabControlPages.GeneralInput);
            indices.Add(ETabControlPages.GeometryInput);
            if (steelShearHeadVisibility == Visibility.Visible)
            {
                indices.Add(ETabControlPages.SteelShearHead);
            }
            indices.Add(ETabControlPages.MaterialInput);
            indices.Add(ETabControlPages.StaticLoadsInput);

            if (dynamicTabItemVisibility == Visibility.Visible)
                indices.Add(ETabControlPages.DynamicLoadsInput);

            if (this.bondProofTabItemVisibility==Visibility.Visible)
                indices.Add(ETabControlPages.BondProofInput);
            return indices;
        }
        /// <summary>
        /// HDB-S offers these four pages whatever the visibility fields hold.
        /// </summary>
        private List<ETabControlPages> getIndicesHdbS()
        {
            return new List<ETabControlPages> {
                ETabControlPages.GeneralInput,
                ETabControlPages.GeometryInputHdbS,
                ETabControlPages.MaterialInputHdbS,
                ETabControlPages.StaticLoadsInputHdbS
            };
        }

        /// <summary>
        /// Built fresh on every call from the current HDB-S flag and visibility fields. A list kept
        /// by a caller does not follow later changes.
        /// </summary>
        internal List<ETabControlPages> getCurrentTabIncides()
        {
            if(this.Position.IsHDBS==false)
            {
                return this.getIndicesHdb();
            }
            else
            {
                return this.getIndicesHdbS();
            }
            
        }
        #region TabControl Index

        /// <summary>
        /// Finds the current page's position in the list and steps one back. If isValidIndex
        /// accepts that position, it returns the enum value stored there, which is the number
        /// TabControlSelectedIndex expects; otherwise it returns GeneralInput and false. Example
        /// with [0, 1, 4, 6, 8] and MaterialInput (4) selected: position 2 becomes 1, giving
        /// GeometryInput (1).
        /// </summary>
        internal bool hasPreviouseTab(out int previouseIndex)
        {
            List<ETabControlPages> indices = this.getCurrentTabIncides();
            previouseIndex = indices.IndexOf((ETabControlPages) this.TabControlSelectedIndex);
            bool valid = isValidIndex(--previouseIndex, indices.Count);

            previouseIndex = (int)(valid ? indices[previouseIndex] : ETabControlPages.GeneralInput);
            return valid;
        }

        /// <summary>
        /// Mirror of hasPreviouseTab, one step forward. With [0, 1, 4, 6, 8] and StaticLoadsInput
        /// (6) selected, position 3 becomes 4, giving DynamicLoadsInput (8). If the current page is
        /// not in the list, IndexOf yields -1 and the increment turns it into 0, the first
        /// position.
        /// </summary>
        internal bool hasNextTab(out int nextIndex)
        {
            List<ETabControlPages> indices = this.getCurrentTabIncides();
            nextIndex = indices.IndexOf((ETabControlPages)this.TabControlSelectedIndex);
            bool valid = isValidIndex(++nextIndex, indices.Count);

            nextIndex = (int)(valid ? indices[nextIndex] : ETabControlPages.GeneralInput);
            return valid;
        }

        /// <summary>
        /// GeneralInput is in both lists and the current page is not, so whenever this branch runs,
        /// the setter accepts the reset.
        /// </summary>
        private void validateActiveTab()
        {
            if(!this.getCurrentTabIncides().Contains((ETabControlPages)this.TabControlSelectedIndex))
            {
                TabControlSelectedIndex = (int)ETabControlPages.GeneralInput;
            }            
        }
        #endregion
    }
}
