/*
 * Exposes a validation message and whether it is visible, with change notification.
 */
using System.ComponentModel;
using SOLRITO.Contracts;

namespace  SOLRITO.DependencyRules {
    public interface IValidationMessageProvider : INotifyPropertyChanged {
        bool IsVisible { get; }
        IValidationMessage Message { get; }
    }
}
