using System.ComponentModel;

namespace SOLRITO.DependencyRules {
    /// <summary>
    /// Honalten aller Position-abhängigen Werte und allg. Daten, die zum auslösen der Regel-Logik benötigt werden.
    /// </summary>
    public interface IPositionProvider : INotifyPropertyChanged {
        /// <summary>
        /// Its PropertyChanged events reach every AbstractDependencyRule through
        /// OnPositionProviderChanged.
        /// </summary>
        Project.HDBPosition Position { get; }
    }
}
