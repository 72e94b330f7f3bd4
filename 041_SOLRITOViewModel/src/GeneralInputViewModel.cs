namespace SOLRITO.ViewModel
{
    /// <summary>
    /// The view model of the general input page (GeneralInputPage).
    /// Its controls need no more than the position that ViewModelBase holds.
    /// </summary>
    public class GeneralInputViewModel : ViewModelBase
    {
    }
}
