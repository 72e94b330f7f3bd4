namespace SOLRITO.ViewModel
{
    /// <summary>
    /// The view model of the dynamic calculation options (DynamicCalcOptions).
    /// Its controls need no more than the position that ViewModelBase holds.
    /// </summary>
    public class DynamicCalcOptionsViewModel : ViewModelBase
    {
    }
}
