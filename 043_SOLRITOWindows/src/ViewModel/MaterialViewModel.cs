namespace SOLRITO.ViewModel
{
    /// <summary>
    /// The view model of the material input page (MaterialInputPage): the position of the view controller, read by the page's own
    /// controls; it adds nothing to ViewModelBase.
    /// </summary>
    public class MaterialViewModel : ViewModelBase
    {
    }
}
