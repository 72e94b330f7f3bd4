// Stand-in for Telerik UI for WPF: StyleManager and the themes 047 picks; a theme here is a name only, the look stays WPF's.
using System.Windows;

namespace Telerik.Windows.Controls
{
    public static class StyleManager
    {
        public static readonly DependencyProperty ThemeProperty =
            DependencyProperty.RegisterAttached("Theme", typeof(Theme), typeof(StyleManager));

        public static Theme ApplicationTheme { get; set; }

        public static void SetTheme(DependencyObject element, Theme value)
        {
            element.SetValue(ThemeProperty, value);
        }
    }

    public abstract class Theme
    {
    }

    public class Office_BlackTheme : Theme { }

    public class Office_BlueTheme : Theme { }

    public class Office_SilverTheme : Theme { }

    public class Expression_DarkTheme : Theme { }

    public class SummerTheme : Theme { }

    public class VistaTheme : Theme { }

    public class Windows7Theme : Theme { }

    public class Windows8Theme : Theme { }

    public class Windows8TouchTheme : Theme { }

    public class TransparentTheme : Theme { }
}
