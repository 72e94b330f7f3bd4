using SellaVia.Common;

namespace SOLRITO.Windows.Docking.Controls
{
    /// <summary>
    /// An entry of the "View" menu: its text and the command run on a click.
    /// </summary>
    public interface IMenuItem
    {
        string Header { get; }

        ICommand ClickCommand { get; }
    }
}
