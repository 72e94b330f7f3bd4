// Stand-in for Telerik UI for WPF: RadRoutedEventArgs and its handler, the arguments of the menu events.
using System.Windows;

namespace Telerik.Windows
{
    public delegate void RadRoutedEventHandler(object sender, RadRoutedEventArgs e);

    public class RadRoutedEventArgs : RoutedEventArgs
    {
        public RadRoutedEventArgs(RoutedEvent routedEvent, object source) : base(routedEvent, source)
        {
        }

        protected override void InvokeEventHandler(System.Delegate genericHandler, object genericTarget)
        {
            ((RadRoutedEventHandler)genericHandler)(genericTarget, this);
        }
    }
}
