namespace SOLRITO.ViewModel
{
    /// <summary>
    /// The view model of the static calculation options (staticCalcOptions).
    /// Its controls need no more than the position that ViewModelBase holds.
    /// </summary>
    public class StaticCalcOptionsViewModel : ViewModelBase
    {
    }
}
