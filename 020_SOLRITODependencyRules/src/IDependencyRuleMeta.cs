using System.ComponentModel.Composition;

namespace SOLRITO.DependencyRules {
    /// <summary>
    /// Erweitert die Metainformationen um die Angabe des Trigger-Propertynamens.
    /// </summary>
    public interface IDependencyRuleMeta {
        /// <summary>
        /// Gibt die zu triggernen Eigenschaften der Regel an.
        /// </summary>
        string[] Triggers { get; }
    }
}
