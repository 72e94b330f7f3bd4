namespace SOLRITO.ViewModel
{
    /// <summary>
    /// The view model of the steel shear head input page (SteelShearHeadControl): the position of the view controller, read by the page's own
    /// controls; it adds nothing to ViewModelBase.
    /// </summary>
    public class SteelShearHeadControlViewModel : ViewModelBase
    {
    }
}
