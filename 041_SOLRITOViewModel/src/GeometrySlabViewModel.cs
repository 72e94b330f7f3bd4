namespace SOLRITO.ViewModel
{
    /// <summary>
    /// The view model of the slab geometry input page (GeometrySlabInputPage).
    /// Its controls need no more than the position that ViewModelBase holds.
    /// </summary>
    public class GeometrySlabViewModel : ViewModelBase
    {
    }
}
