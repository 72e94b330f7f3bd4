// Stand-in for AvalonDock: the docking manager, its content classes and enums that 043 calls.
using System.Windows;
using System.Windows.Controls;

namespace AvalonDock
{
    public enum DockableContentState
    {
        Docked
    }

    public enum AnchorStyle
    {
        Left
    }

    public abstract class ManagedContent : ContentControl
    {
    }

    public class DockableContent : ManagedContent
    {
    }

    /// <summary>Shows and hides the contents; no docking layout is drawn, so state and anchor are not kept.</summary>
    public class DockingManager : ContentControl
    {
        public void Show(DockableContent content)
        {
            content.Visibility = Visibility.Visible;
        }

        public void Show(DockableContent content, DockableContentState state, AnchorStyle anchor)
        {
            content.Visibility = Visibility.Visible;
        }

        public void Hide(ManagedContent content)
        {
            content.Visibility = Visibility.Collapsed;
        }
    }
}
