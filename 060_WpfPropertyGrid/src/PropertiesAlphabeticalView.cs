using System.Windows;
using System.Windows.Controls;
namespace WpfPropertyGrid
{
    /// <summary>
    /// Represents a view of properties that displays them in alphabetical order by name.
    /// </summary>
    public class PropertiesAlphabeticalView : Control
    {
        static PropertiesAlphabeticalView()
        {
            // Looks up the theme style keyed by this type; otherwise the base Control style
            // applies.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(PropertiesAlphabeticalView), new FrameworkPropertyMetadata(typeof(PropertiesAlphabeticalView)));
        }
    }
}
