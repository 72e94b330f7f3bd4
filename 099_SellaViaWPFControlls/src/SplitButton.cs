using System.Windows.Controls;
using System.Windows.Controls.Primitives;

namespace SellaVia.WPF.Controlls
{
    /// <summary>
    /// A button that drops down its context menu under itself when clicked.
    /// </summary>
    public class SplitButton : Button
    {
        protected override void OnClick()
        {
            base.OnClick();
            if (ContextMenu != null)
            {
                ContextMenu.PlacementTarget = this;
                ContextMenu.Placement = PlacementMode.Bottom;
                ContextMenu.IsOpen = true;
            }
        }
    }
}
