using System;
using System.Windows.Input;
using System.ComponentModel;

namespace SOLRITO.Extended
{
    /// <summary>
    /// Represents a command that is based on a delegate function.
    /// </summary>
    /// <seealso cref="System.Windows.Input.ICommand" />
    public class ActionCommand : ICommand
    {
        /// <summary>
        /// Occurs when a property value changes.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Defines the method to be called when the command asks if it can execute.
        /// </summary>
        public delegate bool CanExecuteDelegate(object parameter);

        /// <summary>
        /// Defines the method to be called when the command is invoked.
        /// </summary>
        private Action<object> action;
        /// <summary>
        /// May be null. Then only the Enabled flag decides CanExecute.
        /// </summary>
        private CanExecuteDelegate canExecute;

        /// <summary>
        /// Indicates whether enabled.
        /// </summary>
        private bool enabled = true;

        /// <summary>
        /// Initializes a new instance of the <see cref="ActionCommand"/> class.
        /// </summary>
        /// <param name="action">The action.</param>
        public ActionCommand(Action<object> action)
            : this(action, null) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="ActionCommand"/> class.
        /// </summary>
        /// <param name="action">The action.</param>
        /// <param name="canExecute">The can execute.</param>
        public ActionCommand(Action<object> action, CanExecuteDelegate canExecute)
        {
            this.action = action;
            this.canExecute = canExecute;
        }

        /// <summary>
        /// Gets or sets text displayed.
        /// </summary>
        string displayText = string.Empty;
        public string DisplayText
        {
            get { return displayText; }
            set
            {
                // Notifies only on an actual change.
                if (displayText != value) {
                    displayText = value;
                    firePropertyChanged("DisplayText");
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is enabled.
        /// </summary>
        public bool Enabled
        {
            get { return enabled; }
            set
            {
                // CanExecuteChanged is raised on every assignment, even an unchanged one, so bound
                // controls query CanExecute again.
                enabled = value;
                if (CanExecuteChanged != null) CanExecuteChanged(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Defines the method that determines whether the command can execute in its current state.
        /// </summary>
        public bool CanExecute(object parameter)
        {
            // With a delegate, each query overwrites enabled with its result, so a value set
            // through Enabled lasts only until the next query. The event is raised only on a real
            // change. A handler that responds by calling CanExecute again therefore does not loop.
            if (canExecute != null) {
                bool old = enabled;
                enabled = canExecute(parameter);
                if (old != enabled && CanExecuteChanged != null) CanExecuteChanged(this, EventArgs.Empty);
            }
            return enabled;
        }

        /// <summary>
        /// Occurs when changes occur that affect whether or not the command should execute.
        /// </summary>
        public event EventHandler CanExecuteChanged;

        /// <summary>
        /// Defines the method to be called when the command is invoked.
        /// </summary>
        /// <param name="parameter">Data used by the command.</param>
        public void Execute(object parameter)
        {
            // A null action makes Execute do nothing, even when CanExecute returns true.
            if (action != null) action(parameter);
        }

        /// <summary>
        /// Fires the property changed.
        /// </summary>
        /// <param name="propertyName">Name of the property.</param>
        protected void firePropertyChanged(string propertyName)
        {
            if (PropertyChanged != null) PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
