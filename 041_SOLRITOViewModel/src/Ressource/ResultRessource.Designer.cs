namespace SOLRITO.ViewModel.Ressource {
    /// <summary>
    ///   A strongly-typed resource class, for looking up localized strings, etc.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class ResultRessource {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal ResultRessource() {
        }
        
        /// <summary>
        ///   Returns the cached ResourceManager instance used by this class.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("HDB.ViewModel.Ressource.ResultRessource", typeof(ResultRessource).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   Overrides the current thread's CurrentUICulture property for all
        ///   resource lookups using this strongly typed resource class.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to According to SIA 262:2013, section 4.3.6.1.2, a structure needs reinforcement to ensure its deformat.
        /// </summary>
        internal static string AccordingToSIA2622013Section43612AStructur {
            get {
                return ResourceManager.GetString("AccordingToSIA2622013Section43612AStructur", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Additional shear reinforcement required.
        /// </summary>
        internal static string AddionalShearReinforcementRequired {
            get {
                return ResourceManager.GetString("AddionalShearReinforcementRequired", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Available.
        /// </summary>
        internal static string Available {
            get {
                return ResourceManager.GetString("Available", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Chosen.
        /// </summary>
        internal static string Chosen {
            get {
                return ResourceManager.GetString("Chosen", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to {0} combinations per column.
        /// </summary>
        internal static string CombinationsPerColumn {
            get {
                return ResourceManager.GetString("CombinationsPerColumn", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Could not find a suitable lattice girder arrangement.
        /// </summary>
        internal static string CouldNotFindASuitableLatticeGirderArrangement {
            get {
                return ResourceManager.GetString("CouldNotFindASuitableLatticeGirderArrangement", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Inside.
        /// </summary>
        internal static string Inside {
            get {
                return ResourceManager.GetString("Inside", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to No additional shear reinforcement required.
        /// </summary>
        internal static string NoAdditionalShearReinforcementRequired {
            get {
                return ResourceManager.GetString("NoAdditionalShearReinforcementRequired", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to No HDB punching shear reinforcement required in addition to the steel shear head.
        /// </summary>
        internal static string NoHDBPunchingShearReinforcementRequiredInAdditionToTheSteelshearhead {
            get {
                return ResourceManager.GetString("NoHDBPunchingShearReinforcementRequiredInAdditionToTheSteelshearhead", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Outside.
        /// </summary>
        internal static string Outside {
            get {
                return ResourceManager.GetString("Outside", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Proof of punching shear resistance not realised.
        /// </summary>
        internal static string ProofOfPunchingShearResistanceNotRealised {
            get {
                return ResourceManager.GetString("ProofOfPunchingShearResistanceNotRealised", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Proof of shear resistance not realised.
        /// </summary>
        internal static string ProofOfShearResistanceNotRealised {
            get {
                return ResourceManager.GetString("ProofOfShearResistanceNotRealised", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Seismic calculation.
        /// </summary>
        internal static string SeismicCalculation {
            get {
                return ResourceManager.GetString("SeismicCalculation", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Static calculation.
        /// </summary>
        internal static string StaticCalculation {
            get {
                return ResourceManager.GetString("StaticCalculation", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The bond can not be guaranteed.
        /// </summary>
        internal static string TheBondCanNotBeGuaranteed {
            get {
                return ResourceManager.GetString("TheBondCanNotBeGuaranteed", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The calculation or the short results are not yet implemented..
        /// </summary>
        internal static string TheCalculationOrShortResultsIsNotYetImplemented {
            get {
                return ResourceManager.GetString("TheCalculationOrShortResultsIsNotYetImplemented", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The collapse reinforcement is not spread wide enough.
        /// </summary>
        internal static string TheCollapseReinforcementIsNotSpreadWideEnough {
            get {
                return ResourceManager.GetString("TheCollapseReinforcementIsNotSpreadWideEnough", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The max. allowable reinforcement ratio of {0} was exceeded..
        /// </summary>
        internal static string TheMaxAllowableReinforcementRatioOf0WasExceeded {
            get {
                return ResourceManager.GetString("TheMaxAllowableReinforcementRatioOf0WasExceeded", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The required additional lattice girder can not be arranged.
        /// </summary>
        internal static string TheRequiredAdditionalLatticeGirderCanNotBeArranged {
            get {
                return ResourceManager.GetString("TheRequiredAdditionalLatticeGirderCanNotBeArranged", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The required lattice girder height of {0} mm exceeds the max. permissible..
        /// </summary>
        internal static string TheRequiredLatticeGirderHeightOf0MmExceedsTheMaxPermissible {
            get {
                return ResourceManager.GetString("TheRequiredLatticeGirderHeightOf0MmExceedsTheMaxPermissible", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The slab rotation at failure {1} is smaller than {0}..
        /// </summary>
        internal static string TheSlabRotationAtFailureX1IsSmallerThanX00 {
            get {
                return ResourceManager.GetString("TheSlabRotationAtFailureX1IsSmallerThanX00", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to With all the anchor options set to auto, the proof could possibly be realised..
        /// </summary>
        internal static string WithAllTheAnchorOptionsToAutoCouldPossibly {
            get {
                return ResourceManager.GetString("WithAllTheAnchorOptionsToAutoCouldPossibly", resourceCulture);
            }
        }
    }
}
