namespace SOLRITO.Validation.Ressource {
    /// <summary>
    ///   A strongly-typed resource class for the texts in ValueRangeRessource.resx.
    /// </summary>
    internal class ValueRangeRessource {

        private static global::System.Resources.ResourceManager resourceMan;

        private static global::System.Globalization.CultureInfo resourceCulture;

        internal ValueRangeRessource() {
        }

        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if ((resourceMan == null)) {
                    resourceMan = new global::System.Resources.ResourceManager("SOLRITO.Validation.Ressource.ValueRangeRessource", typeof(ValueRangeRessource).Assembly);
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

        internal static string CostEfficientSolutionPossibleWithACombinationOfSOLRITO23WayUnitsAsAnAlternativeForTheSOLRITOCompleteUnit {
            get {
                return ResourceManager.GetString("CostEfficientSolutionPossibleWithACombinationOfSOLRITO23WayUnitsAsAnAlternativeForTheSOLRITOCompleteUnit", resourceCulture);
            }
        }

        internal static string IsGreaterThan {
            get {
                return ResourceManager.GetString("IsGreaterThan", resourceCulture);
            }
        }

        internal static string IsLowerThan {
            get {
                return ResourceManager.GetString("IsLowerThan", resourceCulture);
            }
        }

        internal static string OpeningCollidesWithTheAreaOfColumnOpening {
            get {
                return ResourceManager.GetString("OpeningCollidesWithTheAreaOfColumnOpening", resourceCulture);
            }
        }

        internal static string TheColumnPenetrationDepthMustNotBeGreaterT {
            get {
                return ResourceManager.GetString("TheColumnPenetrationDepthMustNotBeGreaterT", resourceCulture);
            }
        }
    }
}
