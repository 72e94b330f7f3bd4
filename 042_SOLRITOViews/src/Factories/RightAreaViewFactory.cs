using System.Windows;
using SOLRITO.Contracts;

namespace SOLRITO.Views.Factories
{
    /// <summary>
    /// The right side area of the window (RightArea), made by the class that the window's
    /// RightSideAreaViewFactory finds in its appSettings ("RightAreaViewFactory.Assembly",
    /// "RightAreaViewFactory.Class"). Created once with the factory.
    /// </summary>
    public class RightAreaViewFactory : IViewAreaWPF
    {
        private readonly RightArea m_rightArea = new RightArea();

        public FrameworkElement MainControl
        {
            get { return m_rightArea; }
        }
    }
}
