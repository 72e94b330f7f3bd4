namespace SOLRITO.ViewModel
{
    /// <summary>
    /// The view model of the static loads input page (StaticLoadsInputPage).
    /// Its controls need no more than the position that ViewModelBase holds.
    /// </summary>
    public class StaticLoadsViewModel : ViewModelBase
    {
    }
}
