// Stand-in for Telerik UI for WPF: RadWindowInteropHelper, attached window settings; the stand-in only stores them.
using System.Windows;
using System.Windows.Media;

namespace Telerik.Windows.Controls.Navigation
{
    public static class RadWindowInteropHelper
    {
        public static readonly DependencyProperty AllowTransparencyProperty =
            DependencyProperty.RegisterAttached("AllowTransparency", typeof(bool), typeof(RadWindowInteropHelper), new PropertyMetadata(true));

        public static readonly DependencyProperty ClipMaskCornerRadiusProperty =
            DependencyProperty.RegisterAttached("ClipMaskCornerRadius", typeof(CornerRadius), typeof(RadWindowInteropHelper));

        public static readonly DependencyProperty OpaqueWindowBackgroundProperty =
            DependencyProperty.RegisterAttached("OpaqueWindowBackground", typeof(Brush), typeof(RadWindowInteropHelper));

        public static void SetAllowTransparency(DependencyObject obj, bool value)
        {
            obj.SetValue(AllowTransparencyProperty, value);
        }

        public static void SetClipMaskCornerRadius(DependencyObject obj, CornerRadius value)
        {
            obj.SetValue(ClipMaskCornerRadiusProperty, value);
        }

        public static void SetOpaqueWindowBackground(DependencyObject obj, Brush value)
        {
            obj.SetValue(OpaqueWindowBackgroundProperty, value);
        }
    }
}
