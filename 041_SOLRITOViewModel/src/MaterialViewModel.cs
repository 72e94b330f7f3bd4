namespace SOLRITO.ViewModel
{
    /// <summary>
    /// The view model of the material input page (MaterialInputPage).
    /// Its controls need no more than the position that ViewModelBase holds.
    /// </summary>
    public class MaterialViewModel : ViewModelBase
    {
    }
}
