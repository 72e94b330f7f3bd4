/*
 * Supplies one View3D, created along with the factory, as the WPF control of a view area.
 */
using System.Windows;
using SOLRITO.Contracts;


namespace SOLRITO.Graphic3D.Factories
{
    public class ViewGraphic3DFactory : IViewAreaWPF
    {
        private View3D view3D = new View3D();

        public FrameworkElement MainControl { get { return view3D; } }

        public ViewGraphic3DFactory()
        {
        }

    }
}
