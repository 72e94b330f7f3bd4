/*
 * Declares a handler that receives the sender by reference together with a property name.
 */
namespace SOLRITO.ViewModel
{
    public delegate void FocusChangedEventHandler(ref object sender, string propertyName);

}
