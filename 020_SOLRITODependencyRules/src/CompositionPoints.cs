/*
 * Names the MEF import contract for the rules' position provider.
 */
namespace SOLRITO.DependencyRules {
    public static class CompositionPoints {
        public const string PositionProvider = "CompositionPoints.DependencyRules.PositionProvider";
    }
}
