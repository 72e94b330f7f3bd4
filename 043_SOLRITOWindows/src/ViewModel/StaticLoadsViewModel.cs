namespace SOLRITO.ViewModel
{
    /// <summary>
    /// The view model of the static loads input page (StaticLoadsInputPage): the position of the view controller, read by the page's own
    /// controls; it adds nothing to ViewModelBase.
    /// </summary>
    public class StaticLoadsViewModel : ViewModelBase
    {
    }
}
