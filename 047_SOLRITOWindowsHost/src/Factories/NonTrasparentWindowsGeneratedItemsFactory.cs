/*
 * Makes the docking tool windows opaque. Each window the base factory creates gets transparency
 * turned off, a 3-unit corner clip and a light-gray opaque background before it is handed back.
 */
using System.Windows.Media;
using Telerik.Windows.Controls.Docking;
using Telerik.Windows.Controls.Navigation;
using System.Windows;

namespace SOLRITO.Windows.Host.Factories
{
    public class NonTrasparentWindowsGeneratedItemsFactory : DefaultGeneratedItemsFactory
    {
        public override ToolWindow CreateToolWindow()
        {
            var window = base.CreateToolWindow();

            RadWindowInteropHelper.SetAllowTransparency(window, false);
            RadWindowInteropHelper.SetClipMaskCornerRadius(window, new CornerRadius(3));
            RadWindowInteropHelper.SetOpaqueWindowBackground(window, Brushes.LightGray);

            return window;
        }
    }
}
