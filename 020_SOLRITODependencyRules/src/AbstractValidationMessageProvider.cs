using System.ComponentModel;
using SOLRITO.Contracts;

namespace SOLRITO.DependencyRules {
    /// <summary>
    /// Base of the message providers: a rule shows or hides its message through IsVisible.
    /// </summary>
    public abstract class AbstractValidationMessageProvider : IValidationMessageProvider {
        private bool m_isVisible;

        public event PropertyChangedEventHandler PropertyChanged;

        public abstract IValidationMessage Message { get; }

        public bool IsVisible {
            get { return m_isVisible; }
            set {
                if (m_isVisible != value) {
                    m_isVisible = value;
                    PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(IsVisible)));
                }
            }
        }
    }
}
