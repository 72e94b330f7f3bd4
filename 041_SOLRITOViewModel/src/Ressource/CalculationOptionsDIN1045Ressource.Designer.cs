namespace SOLRITO.ViewModel.Ressource {
    /// <summary>
    ///   A strongly-typed resource class, for looking up localized strings, etc.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class CalculationOptionsDIN1045Ressource {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal CalculationOptionsDIN1045Ressource() {
        }
        
        /// <summary>
        ///   Returns the cached ResourceManager instance used by this class.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("HDB.ViewModel.Ressource.CalculationOptionsDIN1045Ressource", typeof(CalculationOptionsDIN1045Ressource).Assembly);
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
        ///   Looks up a localized string similar to Calculation following the HDB approval.
        /// </summary>
        internal static string CalculationFollowingHDBApproval {
            get {
                return ResourceManager.GetString("CalculationFollowingHDBApproval", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Calculation of shear inserts.
        /// </summary>
        internal static string CalculationOfShearInserts {
            get {
                return ResourceManager.GetString("CalculationOfShearInserts", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Cancel.
        /// </summary>
        internal static string Cancel {
            get {
                return ResourceManager.GetString("Cancel", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Increase the reinforcing ratio following Book 525 (required ρ = {0}).
        /// </summary>
        internal static string IncreaseReinforcingRatioFollowingBook525RequiredP {
            get {
                return ResourceManager.GetString("IncreaseReinforcingRatioFollowingBook525RequiredP", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Increase the reinforcing ratio (required ρ = {0}).
        /// </summary>
        internal static string IncreaseReinforcingRatioRequiredP {
            get {
                return ResourceManager.GetString("IncreaseReinforcingRatioRequiredP", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to OK.
        /// </summary>
        internal static string Ok {
            get {
                return ResourceManager.GetString("Ok", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Options.
        /// </summary>
        internal static string OptionHeader {
            get {
                return ResourceManager.GetString("OptionHeader", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Thus the proof is not possible. Please choose an option..
        /// </summary>
        internal static string ThusTheProofIsNotPossiblePleaseChooseAnOption {
            get {
                return ResourceManager.GetString("ThusTheProofIsNotPossiblePleaseChooseAnOption", resourceCulture);
            }
        }
    }
}
