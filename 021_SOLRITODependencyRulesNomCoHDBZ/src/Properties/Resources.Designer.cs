namespace SOLRITO.DependencyRules.NomCoHDBZ.Properties {
    /// <summary>
    ///   A strongly-typed resource class for the texts in Resources.resx.
    /// </summary>
    internal class Resources {

        private static global::System.Resources.ResourceManager resourceMan;

        private static global::System.Globalization.CultureInfo resourceCulture;

        internal Resources() {
        }

        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if ((resourceMan == null)) {
                    resourceMan = new global::System.Resources.ResourceManager("SOLRITO.DependencyRules.NomCoHDBZ.Properties.Resources", typeof(Resources).Assembly);
                }
                return resourceMan;
            }
        }

        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }

        internal static string UpperConcreteCoverIncreasedFormat {
            get {
                return ResourceManager.GetString("UpperConcreteCoverIncreasedFormat", resourceCulture);
            }
        }
    }
}
