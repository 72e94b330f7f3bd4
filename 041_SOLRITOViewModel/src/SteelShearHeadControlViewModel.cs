namespace SOLRITO.ViewModel
{
    /// <summary>
    /// The view model of the steel shear head input page (SteelShearHeadControl).
    /// Its controls need no more than the position that ViewModelBase holds.
    /// </summary>
    public class SteelShearHeadControlViewModel : ViewModelBase
    {
    }
}
