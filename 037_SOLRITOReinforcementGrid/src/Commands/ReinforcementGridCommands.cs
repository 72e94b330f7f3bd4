/*
 * Defines four WPF routed UI commands for moving, adding and removing reinforcement-grid entries.
 * Each is created once in the static constructor and exposed through a read-only static property,
 * so every binding and handler shares the same instance.
 */
using System.Windows.Input;

namespace SOLRITO.ReinforcementGrid.Commands
{
    public class ReinforcementGridCommands
    {
        private static RoutedUICommand moveUp;
        public static RoutedUICommand MoveUp
        {
            get { return moveUp; }
        }

        private static RoutedUICommand moveDown;
        public static RoutedUICommand MoveDown
        {
            get { return moveDown; }
        }

        private static RoutedUICommand addReinforcementElement;
        public static RoutedUICommand AddReinforcementElement
        {
            get { return addReinforcementElement; }
        }

        private static RoutedUICommand removeReinforcementElement;
        public static RoutedUICommand RemoveReinforcementElement
        {
            get { return removeReinforcementElement; }
        }

        /// <summary>
        /// The static constructor runs before any property is first read, so no getter returns
        /// null.
        /// </summary>
        static ReinforcementGridCommands()
        {
            // Each command uses one string as both display text and name, with this class as owner
            // type. No input gestures are attached.
            moveUp = new RoutedUICommand("MoveUp", "MoveUp", typeof(ReinforcementGridCommands));
            moveDown = new RoutedUICommand("MoveDown", "MoveDown", typeof(ReinforcementGridCommands));
            addReinforcementElement = new RoutedUICommand("AddReinforcementElement", "AddReinforcementElement", typeof(ReinforcementGridCommands));
            removeReinforcementElement = new RoutedUICommand("RemoveReinforcementElement", "RemoveReinforcementElement", typeof(ReinforcementGridCommands));
        }
    }
}
