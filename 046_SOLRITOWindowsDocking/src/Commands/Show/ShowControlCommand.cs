using System.Windows.Controls;
using Telerik.Windows.Controls;

namespace SOLRITO.Windows.Docking.Commands.Show
{
    /// <summary>
    /// Shows again the panes of the dock that hold the given control.
    /// </summary>
    public sealed class ShowControlCommand : ParameterCommand<Control>
    {
        public ShowControlCommand(RadDocking RadDocking, Control control)
            : base(new ShowDockingWindowByContentCommand(RadDocking))
        {
            Parameter = control;
        }
    }
}
