/*
 * Exposes an Eyeshot ViewportLayout to consumers that listen through INotifyPropertyChanged.
 */
using devDept.Eyeshot;

namespace SOLRITO.Windows.Controls.Graphic3D.ViewModel
{
    public interface ILayoutProvider : System.ComponentModel.INotifyPropertyChanged
    {
        ViewportLayout Layout { get; }
    }
}
