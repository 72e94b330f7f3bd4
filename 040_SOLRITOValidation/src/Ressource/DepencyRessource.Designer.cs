namespace SOLRITO.Validation.Ressource {
    /// <summary>
    ///   A strongly-typed resource class for the texts in DepencyRessource.resx.
    /// </summary>
    internal class DepencyRessource {

        private static global::System.Resources.ResourceManager resourceMan;

        private static global::System.Globalization.CultureInfo resourceCulture;

        internal DepencyRessource() {
        }

        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if ((resourceMan == null)) {
                    resourceMan = new global::System.Resources.ResourceManager("SOLRITO.Validation.Ressource.DepencyRessource", typeof(DepencyRessource).Assembly);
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

        internal static string FDBII_EdgeDistanceParallelJoint_Format {
            get {
                return ResourceManager.GetString("FDBII_EdgeDistanceParallelJoint_Format", resourceCulture);
            }
        }

        internal static string IsLargerThan {
            get {
                return ResourceManager.GetString("IsLargerThan", resourceCulture);
            }
        }

        internal static string MaxAnchorDiameterForH0Is1 {
            get {
                return ResourceManager.GetString("MaxAnchorDiameterForH0Is1", resourceCulture);
            }
        }

        internal static string PotentialConflictBetweenLongitudinalReinforcementsAndHDBZElementsInCaseOfAMultiLayeredHighlyReinforcedAreaItIsRecommendedToEnsureAProperReinforcementLayoutAndAssembly {
            get {
                return ResourceManager.GetString("PotentialConflictBetweenLongitudinalReinforcementsAndHDBZElementsInCaseOfAMultiLayeredHighlyReinforcedAreaItIsRecommendedToEnsureAProperReinforcementLayoutAndAssembly", resourceCulture);
            }
        }

        internal static string SpecialConstructionOpeningInSteelshearheadAvailableSpecialConstructionNecessaryPleaseContactTheTechnicalOfficeStaffOfDALNONOSwissAGInfoDalnonoCh {
            get {
                return ResourceManager.GetString("SpecialConstructionOpeningInSteelshearheadAvailableSpecialConstructionNecessaryPleaseContactTheTechnicalOfficeStaffOfDALNONOSwissAGInfoDalnonoCh", resourceCulture);
            }
        }

        internal static string SpecialConstructionOpeningInSteelshearheadAvailableSpecialConstructionNecessaryPleaseContactTheTechnicalOfficeStaffOfMeldatorInfo {
            get {
                return ResourceManager.GetString("SpecialConstructionOpeningInSteelshearheadAvailableSpecialConstructionNecessaryPleaseContactTheTechnicalOfficeStaffOfMeldatorInfo", resourceCulture);
            }
        }

        internal static string TheAnchorDistanceMayNotBeSmallerThan6Da {
            get {
                return ResourceManager.GetString("TheAnchorDistanceMayNotBeSmallerThan6Da", resourceCulture);
            }
        }

        internal static string TheColumnPenetrationDepthMustNotBeGreaterT {
            get {
                return ResourceManager.GetString("TheColumnPenetrationDepthMustNotBeGreaterT", resourceCulture);
            }
        }

        internal static string TheConcreteCoverOfTheEuropilzMayNotBeGreaterThan16Dm {
            get {
                return ResourceManager.GetString("TheConcreteCoverOfTheEuropilzMayNotBeGreaterThan16Dm", resourceCulture);
            }
        }

        internal static string TheEdgeDistance {
            get {
                return ResourceManager.GetString("TheEdgeDistance", resourceCulture);
            }
        }

        internal static string TheFootingIsTooCompactPunchingShearDesignI {
            get {
                return ResourceManager.GetString("TheFootingIsTooCompactPunchingShearDesignI", resourceCulture);
            }
        }

        internal static string TheMaximumAnchorDistanceForSlabHeight0Is1 {
            get {
                return ResourceManager.GetString("TheMaximumAnchorDistanceForSlabHeight0Is1", resourceCulture);
            }
        }

        internal static string TheMaximumColumnDimensionShouldNotExceed {
            get {
                return ResourceManager.GetString("TheMaximumColumnDimensionShouldNotExceed", resourceCulture);
            }
        }

        internal static string TheShearSlendernessOfTheFootingIsVeryLarge {
            get {
                return ResourceManager.GetString("TheShearSlendernessOfTheFootingIsVeryLarge", resourceCulture);
            }
        }
    }
}
