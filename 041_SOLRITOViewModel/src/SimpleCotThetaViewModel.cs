namespace SOLRITO.ViewModel
{
    /// <summary>
    /// The view model of the cot theta input page (SimpleCotThetaPage).
    /// Its controls need no more than the position that ViewModelBase holds.
    /// </summary>
    public class SimpleCotThetaViewModel : ViewModelBase
    {
    }
}
