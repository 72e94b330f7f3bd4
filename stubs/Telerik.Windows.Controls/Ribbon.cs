// Stand-in for Telerik UI for WPF: the ribbon window and the ribbon controls that 047's XAML and code use, on plain WPF bases.
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;

namespace Telerik.Windows.Controls
{
    public class RadRibbonWindow : Window
    {
        /// <summary>Whether the window takes the Windows theme; the stand-in only keeps the value.</summary>
        public static bool IsWindowsThemeEnabled { get; set; } = true;
    }

    public class RadRibbonView : ItemsControl
    {
        public static readonly DependencyProperty BackstageProperty =
            DependencyProperty.Register("Backstage", typeof(RadRibbonBackstage), typeof(RadRibbonView));

        public RadRibbonBackstage Backstage
        {
            get => (RadRibbonBackstage)GetValue(BackstageProperty);
            set => SetValue(BackstageProperty, value);
        }
    }

    public class RadRibbonBackstage : ItemsControl
    {
    }

    public class RadRibbonTab : HeaderedItemsControl
    {
    }

    public class RadRibbonGroup : HeaderedItemsControl
    {
    }

    public class RadRibbonButton : Button
    {
    }

    public class RadRibbonToggleButton : ToggleButton
    {
    }

    public class RadRibbonRadioButton : RadioButton
    {
    }

    public class RadRibbonComboBox : ComboBox
    {
    }

    public class RadRibbonDropDownButton : Button
    {
        public static readonly DependencyProperty DropDownContentProperty =
            DependencyProperty.Register("DropDownContent", typeof(object), typeof(RadRibbonDropDownButton));

        public object DropDownContent
        {
            get => GetValue(DropDownContentProperty);
            set => SetValue(DropDownContentProperty, value);
        }
    }

    public class RadRibbonSplitButton : RadRibbonDropDownButton
    {
    }
}
