using System.ComponentModel;
using System.ComponentModel.Composition;

namespace SOLRITO.DependencyRules {
    /// <summary>
    /// Kapselt Regeln, die die Maße in der SOLRITO-Datei in Abhängigkeit von der gewählten
    /// <see cref="IPositionProvider.Position"/> bzw. allgemein von einem <see cref="PropertyChangedEventArgs"/> in
    /// Übereinstimmung bringen.
    /// </summary>
    public abstract class AbstractDependencyRule : IDependencyRule, IPartImportsSatisfiedNotification {
        /// <summary>
        /// MEF fills this from the export registered under the PositionProvider contract name.
        /// </summary>
        [Import(CompositionPoints.PositionProvider)]
        protected IPositionProvider PositionProvider { get; private set; }

        public abstract bool CanExecute(PropertyChangedEventArgs parameter);
        public abstract void Execute(PropertyChangedEventArgs parameter);

        /// <summary>
        /// MEF calls this only after imports are set, so PositionProvider is non-null here; the
        /// handler then stays attached for the rule's lifetime.
        /// </summary>
        public void OnImportsSatisfied() {
            PositionProvider.PropertyChanged += OnPositionProviderChanged;
        }

        /// <summary>
        /// Does nothing by default; override it to react to every PropertyChanged event raised by
        /// the position provider.
        /// </summary>
        protected virtual void OnPositionProviderChanged(object sender, PropertyChangedEventArgs e) { }
    }
}
