using ASFrame.WPF.Controls;

namespace ASFrame.Windows.ViewModels
{
    /// <summary>
    /// Base of view models that back a whole window or dialog.
    /// </summary>
    public abstract class AbstractWindowViewModel : AbstractViewModel
    {
    }
}
