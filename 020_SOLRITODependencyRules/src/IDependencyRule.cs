using System.ComponentModel;

namespace SOLRITO.DependencyRules {
    /// <summary>
    /// Exceution model für Regeln.
    /// </summary>
    public interface IDependencyRule {
        /// <summary>
        /// Meant to be checked before Execute; the argument names the property that changed.
        /// </summary>
        bool CanExecute(PropertyChangedEventArgs parameter);
        void Execute(PropertyChangedEventArgs parameter);
    }
}
