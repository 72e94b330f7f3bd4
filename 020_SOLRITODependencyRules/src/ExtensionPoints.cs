/*
 * Contract names for MEF exports of dependency rules and validation message providers.
 */
namespace SOLRITO.DependencyRules {
    public static class ExtensionPoints {
        public const string Rules = "ExtensionPoints.DependencyRules.Rules";
        public const string MessageProviders = "ExtensionPoints.DependencyRules.MessageProviders";
    }
}
