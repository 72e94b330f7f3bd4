/*
 * Adapts an ICommand to whichever ICommandViewModel is currently assigned, forwarding CanExecute
 * and Execute to it.
 */
using System;
using System.Windows.Input;

namespace SOLRITO.Views
{
    class ToolBarCommand : ICommand
    {
        ICommandViewModel vm;
        public ICommandViewModel ViewModel
        {
            get => vm;
            set
            {
                if (vm != value)
                {
                    vm = value;
                }
            }
        }

        public bool CanExecute(object parameter)
        {
            // With no view model assigned, the command reports itself as enabled, though Execute
            // then does nothing.
            if (vm == null)
                return true;
            return vm.CanExecute(parameter);
        }
        public event EventHandler CanExecuteChanged;

        public void Execute(object parameter)
        {
            if (vm != null)
                vm.Execute(parameter);
        }

        protected void OnCanExecuteChanged()
        {
            // Skips raising when no handler is subscribed, since invoking a null delegate would
            // throw a NullReferenceException.
            if(CanExecuteChanged != null)
                CanExecuteChanged(this, EventArgs.Empty);
        }
    }
}
