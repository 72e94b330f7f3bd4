namespace SOLRITO.ViewModel
{
    /// <summary>
    /// The view model of the static calculation options (staticCalcOptions): the position of the view controller, read by the page's own
    /// controls; it adds nothing to ViewModelBase.
    /// </summary>
    public class StaticCalcOptionsViewModel : ViewModelBase
    {
    }
}
