namespace SOLRITO.ViewModel
{
    /// <summary>
    /// The view model of the reinforcement ratio input page (RohOptionRatioPage).
    /// Its controls need no more than the position that ViewModelBase holds.
    /// </summary>
    public class RohOptionRatioViewModel : ViewModelBase
    {
    }
}
