using System.Windows.Input;

namespace SellaVia.Data.WPF
{
    /// <summary>
    /// Commands of the project explorer's tool bar that the program may replace.
    /// </summary>
    public static class ToolBarCommands
    {
        /// <summary>The explorer's own command: a new position from the specification.</summary>
        internal static readonly RoutedUICommand AddNewPosition = new RoutedUICommand("New position", "NewPosition", typeof(ToolBarCommands));

        public static ICommand NewPosition { get; set; } = AddNewPosition;
    }
}
