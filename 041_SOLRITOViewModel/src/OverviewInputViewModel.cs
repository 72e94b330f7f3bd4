/*
 * Sets the visibility of three optional parts of the overview input page: the dynamic tab, the
 * bond proof tab and the steel shear head input. The inputs are the current position's design
 * code, slab type, product, arrangement type and HDBS flag. The constructor and model
 * notifications call the three Set methods; each reads Position and writes one Visibility
 * property, whose setter raises PropertyChanged only on a real change. ModelPropertyChanged runs
 * only the Set methods that read the changed property. Codes not listed in a method's switch
 * collapse that part.
 */
using System;
using SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Project;
using SOLRITO.ViewModel.Ressource;
using System.Diagnostics;

namespace SOLRITO.ViewModel
{
    /// <summary>
    /// Header-Detail
    /// Viewmodel für die Kopfseite der Übersichtseingabe
    /// Seite mit den Eingabefeldern im oberen bereich der ProductView
    /// </summary>
    public class OverviewInputViewModel : ViewModelBase
    {
        /// <summary>
        /// Unset, each field defaults to Visibility.Visible, the enum's zero value. For the dynamic
        /// tab this matters when a listed code meets a slab type that its inner switch does not
        /// handle.
        /// </summary>
        private System.Windows.Visibility dynamicTabItemVisibility;
        private System.Windows.Visibility bondProofTabItemVisibility;
        private System.Windows.Visibility steelShearHeadVisibility;

        #region constructors
        /// <summary>
        /// Standard, called by ViewModelProvider
        /// </summary>
        public OverviewInputViewModel()
        {
            // Runs all three checks so the properties already match Position before the view first
            // reads them; Position must be available at construction.
            setDesignCode();
        }
        #endregion constructor

        #region Properties
        /// <summary>
        /// used by HDBS XAML
        /// </summary>
        public bool IsHDBS_Value
        {
            // The value is read from Position on every get and not cached, so ModelPropertyChanged
            // raises "IsHDBS_Value" itself so that bindings fetch it again.
            [DebuggerStepThrough]
            get { return Position.IsHDBS; }
        }

        public System.Windows.Visibility DynamicTabItemVisibility
        {
            get
            {
                return this.dynamicTabItemVisibility;
            }
            set
            {
                if (this.dynamicTabItemVisibility != value)
                {
                    this.dynamicTabItemVisibility = value;
                    // The name must match the binding path for the tab to show or hide.
                    OnPropertyChanged("DynamicTabItemVisibility");
                }
            }
        }

        public System.Windows.Visibility BondProofTabItemVisibility
        {
            get
            {
                return this.bondProofTabItemVisibility;
            }
            set
            {
                if (this.bondProofTabItemVisibility != value)
                {
                    bondProofTabItemVisibility = value;
                    OnPropertyChanged("BondProofTabItemVisibility");
                }
            }
        }

        public System.Windows.Visibility SteelShearHeadVisibility
        {
            get
            {
                return this.steelShearHeadVisibility;
            }
            set
            {
                if (this.steelShearHeadVisibility != value)
                {
                    steelShearHeadVisibility = value;
                    OnPropertyChanged("SteelShearHeadVisibility");
                }
            }
        }
        #endregion Properties

        #region private methods
        /// <summary>
        /// The order of the three calls does not matter, because each one writes only its own
        /// property and reads nothing the others set.
        /// </summary>
        private void setDesignCode()
        {
            SetDynamicTabItemVisibility();
            SetBondProofTabItemVisibility();
            SetSteelShearHeadVisibility();
        }

        /// <summary>
        /// The steel shear head input shows only for the SIA 262 codes with a shear head type, or
        /// for ETAD with the DURA steel shear head.
        /// </summary>
        private void SetSteelShearHeadVisibility()
        {
            switch (Position.Common.DesignCode)
            {
                case "SIA 262":
                case "SIA 262 03":
                case "SIA 262:2013":
                case "SIA 262:2013 03":
                    // Under the SIA 262 codes, either shear head type makes the input visible. For
                    // example, "SIA 262:2013" with SchubkopfInnen gives Visible, and any other Art
                    // gives Collapsed.
                    if (Position.Arrangement.Art == HDBArt.SchubkopfAussen
                        || Position.Arrangement.Art == HDBArt.SchubkopfInnen)
                    {
                        SteelShearHeadVisibility = System.Windows.Visibility.Visible;
                    }
                    else
                    {
                        SteelShearHeadVisibility = System.Windows.Visibility.Collapsed;
                    }
                    break;
                case "ETAD":
                    // Under ETAD, only the DURA steel shear head shows the input; every other
                    // arrangement type collapses it.
                    if (Position.Arrangement.Art == HDBArt.DURASteelShearHead)
                    {
                        SteelShearHeadVisibility = System.Windows.Visibility.Visible;
                    }
                    else
                    {
                        SteelShearHeadVisibility = System.Windows.Visibility.Collapsed;
                    }
                    break;
                default:
                    SteelShearHeadVisibility = System.Windows.Visibility.Collapsed;
                    break;
            }
        }

        /// <summary>
        /// The dynamic tab shows only for the listed codes on non-element slabs, without HDBS and
        /// with the SOLRITO product; shear heads under "SIA 262:2013 03" and the DURA steel shear head under ETAD
        /// hide it.
        /// </summary>
        private void SetDynamicTabItemVisibility()
        {
            switch (Position.Common.DesignCode)
            {
                case "HDB + DIN 1045-1":
                case "ÖNorm97":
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
                case "SIA 262:2013 03":
                    // This inner switch has no default case, so a SlabTyp outside the four listed
                    // leaves DynamicTabItemVisibility at its previous value.
                    switch (Position.Geometry.Slab.SlabType)
                    {
                        case SlabTyp.CastInSituSlab:
                        case SlabTyp.BottomPlate:
                        case SlabTyp.SingleFoundation:
                            // With HDBS set, the tab is collapsed whatever the product or
                            // arrangement; the break leaves the inner switch.
                            if (IsHDBS_Value)
                            {
                                DynamicTabItemVisibility = System.Windows.Visibility.Collapsed;
                                break;
                            }
                            else
                            {
                                // Only the HDB product can show the dynamic tab; any other product
                                // collapses it.
                                if (Position.Common.Product == SOLRITO.Contracts.EProduct.HDB)
                                {
                                    if (Position.Common.DesignCode.Equals("SIA 262:2013 03"))
                                    {
                                        // Example: "SIA 262:2013 03", a cast-in-situ slab, the HDB
                                        // product and SchubkopfAussen give Collapsed. The same
                                        // setup with any non-shear-head Art gives Visible.
                                        DynamicTabItemVisibility = ((Position.Arrangement.Art.Equals(HDBArt.SchubkopfAussen))
                                        || (Position.Arrangement.Art.Equals(HDBArt.SchubkopfInnen)))
                                        ? System.Windows.Visibility.Collapsed : System.Windows.Visibility.Visible;
                                    }
                                    else if ((Position.Common.DesignCode.Equals("ETAD")) && (Position.Arrangement.Art.Equals(HDBArt.DURASteelShearHead)))
                                    {
                                        // This branch is entered only when Art is already
                                        // DURASteelShearHead, so the condition always yields
                                        // Collapsed here.
                                        DynamicTabItemVisibility =(Position.Arrangement.Art.Equals(HDBArt.DURASteelShearHead)) ? System.Windows.Visibility.Collapsed: System.Windows.Visibility.Visible;
                                    }
                                    else
                                    {
                                        DynamicTabItemVisibility = System.Windows.Visibility.Visible;
                                    }
                                }
                                else
                                {
                                    DynamicTabItemVisibility = System.Windows.Visibility.Collapsed;
                                }
                            }
                            break;
                        case SlabTyp.PrefabricatedSlab:
                            // A prefabricated slab always hides the dynamic tab for the listed
                            // codes; the bond proof tab uses the opposite slab condition.
                            DynamicTabItemVisibility = System.Windows.Visibility.Collapsed;
                            break;
                    }

                    break;
                default:
                    DynamicTabItemVisibility = System.Windows.Visibility.Collapsed;
                    break;
            }
        }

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
                    // Visible only for a prefabricated slab without HDBS. For example, "EC2D" with
                    // PrefabricatedSlab and no HDBS shows the tab, and a cast-in-situ slab hides
                    // it.
                    if (Position.Geometry.Slab.SlabType == SlabTyp.PrefabricatedSlab && !IsHDBS_Value)
                    {
                        BondProofTabItemVisibility = System.Windows.Visibility.Visible;
                    }
                    else
                        BondProofTabItemVisibility = System.Windows.Visibility.Collapsed;
                    break;
                default:
                    // Debug.WriteLine only produces output in builds with DEBUG defined; the tab
                    // is collapsed either way.
                    System.Diagnostics.Debug.WriteLine("Designcode not supported in BondProofTabitemvisibility!");
                    BondProofTabItemVisibility = System.Windows.Visibility.Collapsed;
                    break;
            }
        }
        #endregion private methods

        #region public methods
        /// <summary>
        /// interest in design code changes
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public override void ModelPropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            string s = e.PropertyName;
            switch (s)
            {
                // "IModel" and "IsHDBS" rerun all three checks and re-announce IsHDBS_Value.
                // "Common.DesignCode" reruns them without raising IsHDBS_Value.
                case "IModel":
                    setDesignCode();
                    OnPropertyChanged("IsHDBS_Value");
                    break;
                case "IsHDBS":
                    setDesignCode();
                    OnPropertyChanged("IsHDBS_Value");
                    break;
                case "Common.DesignCode":
                    setDesignCode();
                    break;
                // The shear head check does not read the slab type, so only the two tab checks are
                // repeated.
                case "Slab.SlabType":
                    SetDynamicTabItemVisibility();
                    SetBondProofTabItemVisibility();
                    break;
                // Art feeds the shear head and dynamic tab checks; the bond proof check does not
                // read it.
                case "Arrangement.Art":
                    SetSteelShearHeadVisibility();
                    SetDynamicTabItemVisibility();
                    break;
                // A product change reruns the dynamic and bond proof checks; the shear head check
                // does not read the product.
                case "Common.Product":
                    SetDynamicTabItemVisibility();
                    SetBondProofTabItemVisibility();
                    break;
                // Other property names change none of the three visibilities, so they are ignored.
                default:
                    break;
            }
        }
        #endregion public methods
    }
}
