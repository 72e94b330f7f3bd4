/*
 * Provides commands for the host. NoRoutedCommand takes its execute and can-execute logic from
 * delegates assigned after construction. HostingCommands creates one routed UI command and two
 * shared NoRoutedCommand instances once, in its static constructor. Because those instances are
 * static, assigning a delegate sets the behavior for every bound control and replaces any earlier
 * one.
 */
using System;
using System.Windows.Input;

namespace SOLRITO.Windows.Host.Commands
{
    public class NoRoutedCommand : ICommand
    {
        private Action<object> _executeDelegate;
        private Func<object, bool> _canExecuteDelegate;

        public NoRoutedCommand()
        {
        }

        public Action<object> ExecuteDelegate
        {
            get { return _executeDelegate; }
            set { _executeDelegate = value; }
        }

        public Func<object, bool> CanExecuteDelegate
        {
            get { return _canExecuteDelegate; }
            set { _canExecuteDelegate = value; }
        }

        public void Execute(object parameter)
        {
            // With no delegate assigned, executing is a silent no-op.
            if (_executeDelegate != null)
            {
                _executeDelegate(parameter);
            }
        }

        public bool CanExecute(object parameter)
        {
            // A missing predicate means the command is always enabled.
            return _canExecuteDelegate == null ? true : _canExecuteDelegate(parameter);
        }

        public event EventHandler CanExecuteChanged
        {
            add
            {
                // Handlers go straight to the command manager's requery event, so enablement is
                // re-checked only when WPF requeries, not when a delegate is swapped.
                CommandManager.RequerySuggested += value;
            }
            remove
            {
                CommandManager.RequerySuggested -= value;
            }
        }
    }

    public static class HostingCommands
    {
        static HostingCommands()
        {
            Theme = new RoutedUICommand();
            Graphic2DVisibility = new NoRoutedCommand();
            ResultsVisibility = new NoRoutedCommand();
        }

        public static RoutedUICommand Theme { get; private set; }

        public static NoRoutedCommand Graphic2DVisibility { get; private set; }

        public static NoRoutedCommand ResultsVisibility { get; private set; }
    }
}
