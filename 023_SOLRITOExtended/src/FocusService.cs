using System.ComponentModel;

using SOLRITO.Contracts;

namespace SOLRITO.Extended
{
    /// <summary>
    /// Passes the focus of an input (an object and a property name; the object is null for a
    /// property path of the position) on to the views that highlight it: the 2D plan and section,
    /// the opening list and the 3D view.
    /// </summary>
    [Service]
    public class FocusService : IFocusService
    {
        public event PropertyChangedEventHandler GotFocus;

        public event PropertyChangedEventHandler LostFocus;

        /// <summary>
        /// Raises GotFocus with the object as sender; without a property name nothing is focused.
        /// </summary>
        public bool Focus(object obj, string propertyName)
        {
            if (propertyName == null) return false;
            GotFocus?.Invoke(obj, new PropertyChangedEventArgs(propertyName));
            return true;
        }

        public bool UnFocus(object obj, string propertyName)
        {
            if (propertyName == null) return false;
            LostFocus?.Invoke(obj, new PropertyChangedEventArgs(propertyName));
            return true;
        }

        public void OnApplicationServiceLoadFinished(IApplicationService sender)
        {
        }

        public void Dispose()
        {
            GotFocus = null;
            LostFocus = null;
        }
    }
}
