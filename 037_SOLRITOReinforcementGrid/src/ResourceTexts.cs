using System.Windows;
using System.Windows.Controls;

namespace SOLRITO.ReinforcementGrid
{
    /// <summary>
    /// Gives the labels and buttons of a dialog their texts from the part's resources: each control
    /// is named like its resource key.
    /// </summary>
    internal static class ResourceTexts
    {
        public static void Fill(FrameworkElement window, params string[] keys)
        {
            foreach (string key in keys)
            {
                ((ContentControl)window.FindName(key)).Content = Ressource.ReinforcementGrid.ResourceManager.GetString(key, Ressource.ReinforcementGrid.Culture);
            }
        }
    }
}
