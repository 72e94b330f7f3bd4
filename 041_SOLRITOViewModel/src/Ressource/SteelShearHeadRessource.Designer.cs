namespace SOLRITO.ViewModel.Ressource {
    /// <summary>
    ///   A strongly-typed resource class, for looking up localized strings, etc.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class SteelShearHeadRessource {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal SteelShearHeadRessource() {
        }
        
        /// <summary>
        ///   Returns the cached ResourceManager instance used by this class.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("HDB.ViewModel.Ressource.SteelShearHeadRessource", typeof(SteelShearHeadRessource).Assembly);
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
        ///   Looks up a localized string similar to Additional parameters (PLUS version).
        /// </summary>
        internal static string AdditionalParametersPlusVersion {
            get {
                return ResourceManager.GetString("AdditionalParametersPlusVersion", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to DALNONO steel shear head type.
        /// </summary>
        internal static string DALNONOSteelshearheadType {
            get {
                return ResourceManager.GetString("DALNONOSteelshearheadType", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Ignore the limit c,Pilz 0.2 dm.
        /// </summary>
        internal static string IgnoreTheLimitCPilz02Dm {
            get {
                return ResourceManager.GetString("IgnoreTheLimitCPilz02Dm", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Ignore the limit max. hHC 80.
        /// </summary>
        internal static string IgnoreTheLimitMaxHHC80 {
            get {
                return ResourceManager.GetString("IgnoreTheLimitMaxHHC80", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Ignore the limit min. column size.
        /// </summary>
        internal static string IgnoreTheLimitMinColumSize {
            get {
                return ResourceManager.GetString("IgnoreTheLimitMinColumSize", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Ignore the limit u,Pilz 12 dm.
        /// </summary>
        internal static string IgnoreTheLimitUPilz12Dm {
            get {
                return ResourceManager.GetString("IgnoreTheLimitUPilz12Dm", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Shared critical section allowed.
        /// </summary>
        internal static string IsSharedCriticalSectionAllowed {
            get {
                return ResourceManager.GetString("IsSharedCriticalSectionAllowed", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Pre-factor manually.
        /// </summary>
        internal static string PreFactorManuelly {
            get {
                return ResourceManager.GetString("PreFactorManuelly", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Steel shear head.
        /// </summary>
        internal static string SteelShearHead {
            get {
                return ResourceManager.GetString("SteelShearHead", resourceCulture);
            }
        }
    }
}
